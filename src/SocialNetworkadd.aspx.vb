' Adds one record to the SocialNetwork table, either starting blank or copied from an existing
' record whose key arrives in the query string. The outer page's Page_Load builds a
' cSocialNetwork_add object and runs Page_Init, which enforces login and add permission and may
' redirect, then Page_Main, which chooses an action code and renders the add form. A posted form
' goes through LoadOldRecord, LoadFormValues (which also takes in the icon upload), ValidateForm
' and AddRow, which saves the uploaded file and inserts the row. The record key, upload state and
' user messages live in session between requests, and ShowMessage writes the messages out and
' clears them. Page_Terminate releases the connection and table objects and redirects when it is
' given a URL.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Data.Common
Imports System.Web

Partial Public Class SocialNetworkadd
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Holds the page object from Page_Load until Page_Unload; it stays Nothing if Page_Load never
    ''' got as far as creating it.
    ''' </summary>
    Public SocialNetwork_add As cSocialNetwork_add

    '
    '  Page Load event
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Create page object
        SocialNetwork_add = New cSocialNetwork_add(Me)
        ' CurrentPage is set before Page_Init and Page_Main run, so both of them run with this
        ' object already registered as the current page.
        CurrentPage = SocialNetwork_add

        ' Page Init
        SocialNetwork_add.Page_Init()
        ' Buffering keeps output on the server, so Page_Terminate can clear whatever has been
        ' written and still issue a redirect.
        Me.Response.Buffer = True

        ' Page Load
        ew_Header(False)
        ' Response.Redirect with a single argument ends the response, so when Page_Init redirects
        ' to the login or list page, this line is never reached.
        SocialNetwork_add.Page_Main()
    End Sub

    '
    '  Page Unload event
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispose runs Page_Terminate with an empty URL, which releases the connection and table
        ' objects without redirecting.
        If Not SocialNetwork_add Is Nothing Then
            SocialNetwork_add.Dispose()
        End If
    End Sub

    ' Page class
    Public Class cSocialNetwork_add
        Inherits AspNetMakerPage
        Implements IDisposable

        Private RsWrk As ArrayList
        ''' <summary>
        ''' The reader and SQL pieces are shared by both user-name lookups in RenderRow, and each
        ''' lookup overwrites what the previous one left.
        ''' </summary>
        Private drWrk As DbDataReader
        Private sSqlWrk, sWhereWrk As String
        Private sFilterWrk As String
        Private arwrk() As String
        Private alwrk As ArrayList
        Private odwrk As OrderedDictionary
        Private armultiwrk() As String

        ''' <summary>
        ''' Each of these is passed through its rendering hook and written only when the result is
        ''' not empty.
        ''' </summary>
        Public PageHeader As String = ""
        Public PageFooter As String = ""

        ' Message
        Public Overloads Property Message() As String
            Get
                ' Returns whatever is stored under the session key; when nothing is stored, the
                ' result is Nothing.
                Return CType(ew_Session("Travel_System_Centralized_Message"), String)
            End Get
            Set(ByVal ewValue As String)
                ' Convert.ToString turns a missing session entry into an empty string. That text
                ' goes to ew_AddMessage together with the new value, and the variable as
                ' ew_AddMessage leaves it is written back, so the setter never assigns the new
                ' value to session directly.
                Dim ewSession As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(ewSession, ewValue)
                ew_Session("Travel_System_Centralized_Message") = ewSession
            End Set
        End Property

        ' Failure message
        Public Overloads Property FailureMessage() As String
            Get
                Return CType(ew_Session("Travel_System_Centralized_Failure_Message"), String)
            End Get
            Set(ByVal ewValue As String)
                ' Follows the same read, combine and write-back pattern as Message, under the
                ' failure key.
                Dim ewSession As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(ewSession, ewValue)
                ew_Session("Travel_System_Centralized_Failure_Message") = ewSession
            End Set
        End Property

        ' Success message
        Public Overloads Property SuccessMessage() As String
            Get
                Return CType(ew_Session("Travel_System_Centralized_Success_Message"), String)
            End Get
            Set(ByVal ewValue As String)
                ' Follows the same read, combine and write-back pattern as Message, under the
                ' success key.
                Dim ewSession As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(ewSession, ewValue)
                ew_Session("Travel_System_Centralized_Success_Message") = ewSession
            End Set
        End Property

        ' Show message
        Public Sub ShowMessage()
            ' Shows the general, success and failure messages, in that order. Each one passes
            ' through Message_Showing, which can rewrite it by reference. A session key is cleared
            ' only when its message is actually written, so a message the hook empties stays in
            ' session for a later request.
            Dim msg As String
            msg = Message
            Message_Showing(msg, "")
            If ew_NotEmpty(msg) Then
                ew_Write("<p class=""ewMessage"">" & msg & "</p>")
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            msg = SuccessMessage
            Message_Showing(msg, "success")
            If ew_NotEmpty(msg) Then
                ew_Write("<p class=""ewSuccessMessage"">" & msg & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            msg = FailureMessage
            Message_Showing(msg, "failure")
            If ew_NotEmpty(msg) Then
                ew_Write("<p class=""ewErrorMessage"">" & msg & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        ' Page URL
        Public ReadOnly Property PageUrl() As String
            Get
                ' The result always ends in "?" or "&", so callers can append parameters directly.
                ' With the token enabled it reads "page?t=" followed by TableVar and "&".
                Dim sUrl As String = ew_CurrentPage() & "?"
                If SocialNetwork.UseTokenInUrl Then sUrl = sUrl & "t=" & SocialNetwork.TableVar & "&" ' Add page token
                Return sUrl
            End Get
        End Property

        Public DbMasterFilter As String
        Public DbDetailFilter As String

        ' Show Page Header
        Public Sub ShowPageHeader()
            ' Page_DataRendering receives the header by reference and can replace it before the
            ' emptiness check.
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        ' Check Token
        Public Function IsPageRequest() As Boolean
            ' With the token enabled, the form's "t" is checked first and a non-empty query-string
            ' "t" then decides instead. If the form matches but the query "t" differs, the result
            ' is False, and with neither present it is also False.
            If SocialNetwork.UseTokenInUrl Then
                Dim bValidRequest As Boolean = False
                If Not ObjForm Is Nothing Then bValidRequest = (SocialNetwork.TableVar = ObjForm.GetValue("t"))
                If ew_Get("t") <> "" Then bValidRequest = (SocialNetwork.TableVar = ew_Get("t"))
                Return bValidRequest
            Else
                Return True
            End If
        End Function

        ' Page object
        Public Shadows ReadOnly Property AspNetPage() As SocialNetworkadd
            Get
                ' m_ParentPage is set in the constructor to the outer page passed in, so this cast
                ' yields the page that created this object.
                Return CType(m_ParentPage, SocialNetworkadd)
            End Get
        End Property

        ' Table object (SocialNetwork)
        Public Overloads Property SocialNetwork() As cSocialNetwork
            Get
                ' Both table properties read and write the parent page's objects, so the table
                ' state is shared with the outer page.
                Return Me.ParentPage.SocialNetwork
            End Get
            Set(ByVal v As cSocialNetwork)
                Me.ParentPage.SocialNetwork = v
            End Set
        End Property

        ' Table object (Users)
        Public Overloads Property Users() As cUsers
            Get
                Return Me.ParentPage.Users
            End Get
            Set(ByVal v As cUsers)
                Me.ParentPage.Users = v
            End Set
        End Property

        Public Priv As Integer
        ''' <summary>
        ''' Filled by LoadOldRecord and left open; Page_Main later turns its current row into the
        ''' dictionary that AddRow receives as RsOld.
        ''' </summary>
        Public OldRecordset As SqlClient.SqlDataReader = Nothing
        ''' <summary>
        ''' True when a source key exists, whether it came from the query string on a first visit or
        ''' from session on a post.
        ''' </summary>
        Public CopyRecord As Boolean

        ' Constructor
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' The constructor requires an existing outer page. It records this page's ID and
            ' names, then creates the language, table and connection objects only when none exist
            ' yet.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "add"
            m_PageObjName = "SocialNetwork_add"
            m_PageObjTypeName = "cSocialNetwork_add"
            If Language Is Nothing Then
                Language = New cLanguage(Me)
            End If
            ' Table objects are created through the parent page's properties, so objects the
            ' parent already holds are reused.
            If SocialNetwork Is Nothing Then
                SocialNetwork = New cSocialNetwork(Me)
            End If
            If Users Is Nothing Then
                Users = New cUsers(Me)
            End If

            ' Table name (for backward compatibility)
            m_TableName = "SocialNetwork"

            ' Table object (for backward compatibility)
            m_Table = SocialNetwork

            ' Set up current table
            CurrentTable = SocialNetwork
            ' Only the connection is created here; Page_Terminate disposes it.
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        ' Term the Page object
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Page_Terminate("")
        End Sub

        '
        '  Page Init
        '
        Public Sub Page_Init()

            ' Security check
            Security = New cAdvancedSecurity(Me)
            ' AutoLogin is attempted only when no user is logged in. If the user is still not
            ' logged in, the current URL is saved before the login redirect.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' The user level is loaded for TableName between the loading and loaded hooks, and
            ' login is checked again after those hooks run.
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' Users without add permission on this table are sent to the list page, with the
            ' current URL saved first.
            If Not Security.CanAdd Then
                Security.SaveLastUrl()
                Page_Terminate("SocialNetworklist.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in user, still between its two hooks.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()
            ' The form object must exist before Page_Loading, Page_Load and Page_Main, because all
            ' later form reads go through ObjForm.
            ObjForm = New cFormObj()

            ' Page loading event
            ParentPage.Page_Loading()

            ' Load Page
            Page_Load()

        End Sub

        ' Page_Terminate
        Public Overloads Sub Page_Terminate(ByVal url As String)
            ' Runs the unload hooks first. Page_Redirecting then receives the URL by reference and
            ' can change or empty it. Resources are disposed before any redirect. An empty URL
            ' means no redirect, and execution carries on.
            Page_Unload()
            ParentPage.Page_Unloaded()
            Dim sRedirectUrl As String = url

            ' Global page terminating event
            Page_Redirecting(sRedirectUrl)

            ' Close connection
            Conn.Dispose()

            ' Table object (SocialNetwork)
            SocialNetwork.Dispose()

            ' Table object (Users)
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                ' Clearing the buffered output first means nothing already written is sent along
                ' with the redirect.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
        End Sub

        ' Page main
        Public Sub Page_Main()

            ' Process form if post back
            If ew_NotEmpty(ObjForm.GetValue("a_add")) Then
                ' The posted a_add value becomes the action code. Only "I", "C" and "A" are acted
                ' on by the Select below.
                SocialNetwork.CurrentAction = ObjForm.GetValue("a_add") ' Get form action
                ' The key comes from session, not from the post. For a copy, this reloads the
                ' source record, so its values and its reader are ready for AddRow.
                CopyRecord = LoadOldRecord() ' Load old recordset
                LoadFormValues() ' Load form values
                ' On a validation error, the action is reset to "I" so the Select does nothing.
                ' The posted values are restored and gsFormError is shown as the failure message.
                If Not ValidateForm() Then
                    SocialNetwork.CurrentAction = "I" ' Form error, reset action
                    SocialNetwork.EventCancelled = True ' Event cancelled
                    Me.RestoreFormValues()
                    Me.FailureMessage = gsFormError
                End If
            Else
                ' On a plain visit, the presence of a query-string key alone chooses copy mode.
                ' For example, SocialNetworkadd.aspx?SocialNetworkID=5 stores key 5 via SetKey,
                ' sets action "C", and LoadRow fills the form from record 5.
                CopyRecord = True
                If ew_Get("SocialNetworkID") <> "" Then
                    SocialNetwork.SocialNetworkID.QueryStringValue = ew_Get("SocialNetworkID")
                    SocialNetwork.SetKey("SocialNetworkID", SocialNetwork.SocialNetworkID.CurrentValue) ' Set up key
                Else
                    ' Clearing the key means a later post sees no source record, so LoadOldRecord
                    ' returns False and leaves OldRecordset empty.
                    SocialNetwork.SetKey("SocialNetworkID", "") ' Clear key
                    CopyRecord = False
                End If
                If CopyRecord Then
                    SocialNetwork.CurrentAction = "C" ' Copy record
                Else
                    SocialNetwork.CurrentAction = "I" ' Display blank record
                    LoadDefaultValues() ' Load default values
                End If
            End If

            ' Perform action based on action code
            Select Case SocialNetwork.CurrentAction
                Case "I" ' Blank record, no action required
                Case "C" ' Copy an existing record
                    ' LoadRow builds its filter from the key set above. When no row matches, the
                    ' failure message is queued and the user goes back to the list.
                    If Not LoadRow() Then ' Load row based on key
                        Me.FailureMessage = Language.Phrase("NoRecord") ' No record found
                        Page_Terminate("SocialNetworklist.aspx") ' No matching record, return to list
                    End If
                Case "A" ' Add new record
                    ' SendEmail is set before AddRow runs, so the table object carries the flag
                    ' through the insert.
                    SocialNetwork.SendEmail = True ' Send email on add success
                    ' Conn.GetRow turns the old reader's current row into the RsOld dictionary.
                    ' AddRow copies the icon column from it when the upload action is "1".
                    If AddRow(Conn.GetRow(OldRecordset)) Then ' Add successful
                        Me.SuccessMessage = Language.Phrase("AddSuccess") ' Set up success message
                        Dim sReturnUrl As String = SocialNetwork.ReturnUrl
                        ' When the return page is the view page, ViewUrl is used instead, so the
                        ' user lands on a URL that carries the key.
                        If ew_GetPageName(sReturnUrl) = "SocialNetworkview.aspx" Then sReturnUrl = SocialNetwork.ViewUrl ' View paging, return to view page with keyurl directly
                        Page_Terminate(sReturnUrl) ' Return to caller
                    Else
                        ' AddRow has already set the failure message. Restoring the form values
                        ' keeps the user's input on the re-rendered form.
                        SocialNetwork.EventCancelled = True ' Event cancelled
                        Me.RestoreFormValues() ' Add failed, restore form values
                    End If
            End Select

            ' Render row based on row type
            SocialNetwork.RowType = EW_ROWTYPE_ADD ' Render add type

            ' Render row
            SocialNetwork.ResetAttrs()
            ' RowType is set to the add type just before this call, so RenderRow takes its add
            ' branch and prepares edit values and field titles.
            RenderRow()
        End Sub

        ' Get upload files
        Sub GetUploadFiles()
            ' Get upload data
            Dim index As Integer = ObjForm.Index
            ' a_confirm is read at form index 0, and the caller's index is then restored. A posted
            ' confirm restores the upload from session instead of reading the file again.
            ObjForm.Index = 0
            Dim bPostBack As Boolean = ew_NotEmpty(ObjForm.GetValue("a_confirm"))
            ObjForm.Index = index
            ' The upload helper is pointed at the same form index before it restores its stored
            ' database value from session.
            SocialNetwork.SocialNetworkIcon.Upload.Index = ObjForm.Index
            SocialNetwork.SocialNetworkIcon.Upload.RestoreDbFromSession()
            If bPostBack Then
                SocialNetwork.SocialNetworkIcon.Upload.RestoreFromSession()
            Else
                SocialNetwork.SocialNetworkIcon.Upload.SetForm(ObjForm)
                ' On an upload failure, its message is written and the page is terminated without
                ' redirecting; ew_End then stops further processing.
                If Not SocialNetwork.SocialNetworkIcon.Upload.UploadFile() Then
                    ew_Write(SocialNetwork.SocialNetworkIcon.Upload.Message)
                    Page_Terminate("")
                    ew_End()
                End If
                ' A successful upload is kept in session for the next request, and its file name
                ' becomes the icon field's current value.
                SocialNetwork.SocialNetworkIcon.Upload.SaveToSession()
                SocialNetwork.SocialNetworkIcon.CurrentValue = SocialNetwork.SocialNetworkIcon.Upload.FileName
            End If
        End Sub

        ' Load default values
        Sub LoadDefaultValues()
            ' Every editable field starts as DBNull, and each OldValue mirrors its current value.
            ' For the icon, the value stored by the upload helper is the one cleared and mirrored.
            SocialNetwork.SocialNetworkName.CurrentValue = System.DBNull.Value
            SocialNetwork.SocialNetworkName.OldValue = SocialNetwork.SocialNetworkName.CurrentValue
            SocialNetwork.SocialNetworkIcon.Upload.DbValue = System.DBNull.Value
            SocialNetwork.SocialNetworkIcon.OldValue = SocialNetwork.SocialNetworkIcon.Upload.DbValue
            SocialNetwork.SocialNetworkIcon.CurrentValue = System.DBNull.Value
            SocialNetwork.UserID_Add.CurrentValue = System.DBNull.Value
            SocialNetwork.UserID_Add.OldValue = SocialNetwork.UserID_Add.CurrentValue
            SocialNetwork.Date_Add.CurrentValue = System.DBNull.Value
            SocialNetwork.Date_Add.OldValue = SocialNetwork.Date_Add.CurrentValue
        End Sub

        ' Load form values
        Sub LoadFormValues()

            ' Get upload data
            GetUploadFiles()

            ' Field SocialNetworkName
            If Not SocialNetwork.SocialNetworkName.FldIsDetailKey Then
                ' Fields flagged as detail keys are skipped, so their values are not overwritten
                ' from the post. GetUploadFiles runs first, so the icon state is in place before
                ' validation.
                SocialNetwork.SocialNetworkName.FormValue = ObjForm.GetValue("x_SocialNetworkName")
            End If

            ' Field UserID_Add
            If Not SocialNetwork.UserID_Add.FldIsDetailKey Then
                SocialNetwork.UserID_Add.FormValue = ObjForm.GetValue("x_UserID_Add")
            End If

            ' Field Date_Add
            If Not SocialNetwork.Date_Add.FldIsDetailKey Then
                SocialNetwork.Date_Add.FormValue = ObjForm.GetValue("x_Date_Add")
                If ObjForm.HasValue("x_Date_Add") Then
                    ' The date is converted back with the same format code 11 that RenderRow uses,
                    ' but only when the post actually contains the field.
                    SocialNetwork.Date_Add.CurrentValue = ew_UnformatDateTime(SocialNetwork.Date_Add.CurrentValue, 11)
                End If
            End If
        End Sub

        ' Restore form values
        Sub RestoreFormValues()
            ' Re-reads the copy source first, which resets the stored icon value. The posted text
            ' fields then override the loaded values; here the date is unformatted without
            ' checking that it was posted.
            LoadOldRecord()
            SocialNetwork.SocialNetworkName.CurrentValue = SocialNetwork.SocialNetworkName.FormValue
            SocialNetwork.UserID_Add.CurrentValue = SocialNetwork.UserID_Add.FormValue
            SocialNetwork.Date_Add.CurrentValue = SocialNetwork.Date_Add.FormValue
            SocialNetwork.Date_Add.CurrentValue = ew_UnformatDateTime(SocialNetwork.Date_Add.CurrentValue, 11)
            SocialNetwork.SocialNetworkID.CurrentValue = SocialNetwork.SocialNetworkID.FormValue
        End Sub

        ' Load row based on key values
        Function LoadRow() As Boolean
            ' Row_Selecting receives the key filter by reference and may change it before the SQL
            ' is built. Any exception yields False, and Finally closes the temporary reader on
            ' every path, including the early Return.
            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim sFilter As String = SocialNetwork.KeyFilter
            SocialNetwork.Row_Selecting(sFilter) ' Call Row Selecting event

            ' Load SQL based on filter
            SocialNetwork.CurrentFilter = sFilter
            Dim sSql As String = SocialNetwork.SQL
            Try
                dr = Conn.GetTempDataReader(sSql)
                If Not dr.Read() Then ' No record found
                    Return False
                End If

                ' Load row values
                LoadRowValues(dr)
                Return True
            Catch
                Return False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Sub LoadRowValues(ByRef dr As SqlClient.SqlDataReader)
            ' A Nothing reader leaves every field unchanged.
            If (dr Is Nothing) Then
                Return
            End If

            ' Get the field contents
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            SocialNetwork.Row_Selected(row)
            SocialNetwork.SocialNetworkID.DbValue = row("SocialNetworkID")
            SocialNetwork.SocialNetworkName.DbValue = row("SocialNetworkName")
            ' The icon goes into the upload helper's DbValue, not into the field's CurrentValue.
            ' RenderRow and AddRow both test that value.
            SocialNetwork.SocialNetworkIcon.Upload.DbValue = row("SocialNetworkIcon")
            SocialNetwork.UserID_Add.DbValue = row("UserID_Add")
            SocialNetwork.Date_Add.DbValue = row("Date_Add")
            SocialNetwork.UserID_Edit.DbValue = row("UserID_Edit")
            SocialNetwork.Date_Edit.DbValue = row("Date_Edit")
        End Sub

        ' Load old record
        Function LoadOldRecord() As Boolean

            ' Load key values from Session
            Dim bValidKey As Boolean = True
            ' The key comes from session, where Page_Main stored it with SetKey on the first
            ' visit.
            If ew_NotEmpty(SocialNetwork.GetKey("SocialNetworkID")) Then
                SocialNetwork.SocialNetworkID.CurrentValue = SocialNetwork.GetKey("SocialNetworkID") ' SocialNetworkID
            Else
                bValidKey = False
            End If

            ' Load old recordset
            If bValidKey Then
                SocialNetwork.CurrentFilter = SocialNetwork.KeyFilter
                Dim sSql As String = SocialNetwork.SQL
                ' The reader is kept in OldRecordset instead of being closed, because Page_Main
                ' reads its current row again before AddRow runs.
                OldRecordset = Conn.GetTempDataReader(sSql)

                ' Load row values
                If Not OldRecordset Is Nothing Then
                    If OldRecordset.Read() Then
                        LoadRowValues(OldRecordset)
                        Return True
                    End If
                End If
            Else
                OldRecordset = Nothing
            End If
            ' Reached when the key is empty (False) or when the key is set but no row was read. In
            ' the second case the result is True, so CopyRecord can be True even when the source
            ' row is missing.
            Return bValidKey
        End Function

        ' Render row values based on field settings
        Sub RenderRow()

            ' Call Row_Rendering event
            SocialNetwork.Row_Rendering()

            ' The view branch shows user names instead of IDs and formatted dates instead of raw
            ' values, and it links both name and icon to the stored file.
            If SocialNetwork.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' SocialNetworkName
                SocialNetwork.SocialNetworkName.ViewValue = SocialNetwork.SocialNetworkName.CurrentValue
                SocialNetwork.SocialNetworkName.ViewCustomAttributes = ""

                ' SocialNetworkIcon
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    SocialNetwork.SocialNetworkIcon.ViewValue = SocialNetwork.SocialNetworkIcon.Upload.DbValue
                Else
                    SocialNetwork.SocialNetworkIcon.ViewValue = ""
                End If
                SocialNetwork.SocialNetworkIcon.ViewCustomAttributes = ""

                ' UserID_Add
                If ew_NotEmpty(SocialNetwork.UserID_Add.CurrentValue) Then
                    ' Builds a one-row lookup of the user's full name. For a value that
                    ' ew_AdjustSql returns as 7, the query reads SELECT [FullName] FROM
                    ' [dbo].[Users] WHERE ([UserID] = 7).
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(SocialNetwork.UserID_Add.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    ' When no user matches, the raw ID is shown instead of a name.
                    If drWrk.Read() Then
                        SocialNetwork.UserID_Add.ViewValue = drWrk("FullName")
                    Else
                        SocialNetwork.UserID_Add.ViewValue = SocialNetwork.UserID_Add.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    SocialNetwork.UserID_Add.ViewValue = System.DBNull.Value
                End If
                SocialNetwork.UserID_Add.ViewCustomAttributes = ""

                ' Date_Add
                SocialNetwork.Date_Add.ViewValue = SocialNetwork.Date_Add.CurrentValue
                ' Format code 11 is the same one used to unformat the posted date.
                SocialNetwork.Date_Add.ViewValue = ew_FormatDateTime(SocialNetwork.Date_Add.ViewValue, 11)
                SocialNetwork.Date_Add.ViewCustomAttributes = ""

                ' UserID_Edit
                If ew_NotEmpty(SocialNetwork.UserID_Edit.CurrentValue) Then
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(SocialNetwork.UserID_Edit.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        SocialNetwork.UserID_Edit.ViewValue = drWrk("FullName")
                    Else
                        SocialNetwork.UserID_Edit.ViewValue = SocialNetwork.UserID_Edit.CurrentValue
                    End If
                    Conn.CloseTempDataReader()
                Else
                    SocialNetwork.UserID_Edit.ViewValue = System.DBNull.Value
                End If
                SocialNetwork.UserID_Edit.ViewCustomAttributes = ""

                ' Date_Edit
                SocialNetwork.Date_Edit.ViewValue = SocialNetwork.Date_Edit.CurrentValue
                SocialNetwork.Date_Edit.ViewValue = ew_FormatDateTime(SocialNetwork.Date_Edit.ViewValue, 11)
                SocialNetwork.Date_Edit.ViewCustomAttributes = ""

                ' SocialNetworkName
                SocialNetwork.SocialNetworkName.LinkCustomAttributes = ""
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    ' The link is the upload path plus the view value, falling back to the current
                    ' value when the view value is empty. It opens in a new window, and during an
                    ' export it becomes a full URL.
                    SocialNetwork.SocialNetworkName.HrefValue = ew_UploadPathEx(False, SocialNetwork.SocialNetworkIcon.UploadPath) & IIf(ew_NotEmpty(SocialNetwork.SocialNetworkIcon.ViewValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.ViewValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.CurrentValue))
                    SocialNetwork.SocialNetworkName.LinkAttrs("target") = "_blank"
                    If SocialNetwork.Export <> "" Then SocialNetwork.SocialNetworkName.HrefValue = ew_ConvertFullUrl(Convert.ToString(SocialNetwork.SocialNetworkName.HrefValue))
                Else
                    SocialNetwork.SocialNetworkName.HrefValue = ""
                End If
                SocialNetwork.SocialNetworkName.TooltipValue = ""

                ' SocialNetworkIcon
                SocialNetwork.SocialNetworkIcon.LinkCustomAttributes = ""
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    SocialNetwork.SocialNetworkIcon.HrefValue = ew_UploadPathEx(False, SocialNetwork.SocialNetworkIcon.UploadPath) & IIf(ew_NotEmpty(SocialNetwork.SocialNetworkIcon.ViewValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.ViewValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.CurrentValue))
                    SocialNetwork.SocialNetworkIcon.LinkAttrs("target") = "_blank"
                    If SocialNetwork.Export <> "" Then SocialNetwork.SocialNetworkIcon.HrefValue = ew_ConvertFullUrl(Convert.ToString(SocialNetwork.SocialNetworkIcon.HrefValue))
                Else
                    SocialNetwork.SocialNetworkIcon.HrefValue = ""
                End If
                SocialNetwork.SocialNetworkIcon.TooltipValue = ""

                ' UserID_Add
                SocialNetwork.UserID_Add.LinkCustomAttributes = ""
                SocialNetwork.UserID_Add.HrefValue = ""
                SocialNetwork.UserID_Add.TooltipValue = ""

                ' Date_Add
                SocialNetwork.Date_Add.LinkCustomAttributes = ""
                SocialNetwork.Date_Add.HrefValue = ""
                SocialNetwork.Date_Add.TooltipValue = ""
            ElseIf SocialNetwork.RowType = EW_ROWTYPE_ADD Then ' Add row
                ' SocialNetworkName
                SocialNetwork.SocialNetworkName.EditCustomAttributes = ""
                ' The name is HTML-encoded because it is placed into the edit control's value.
                SocialNetwork.SocialNetworkName.EditValue = ew_HtmlEncode(SocialNetwork.SocialNetworkName.CurrentValue)

                ' SocialNetworkIcon
                SocialNetwork.SocialNetworkIcon.EditCustomAttributes = ""
                ' The edit value is the stored file name, or an empty string when no file is
                ' stored. Both link targets below are built from it, the same way as in the view
                ' branch.
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    SocialNetwork.SocialNetworkIcon.EditValue = SocialNetwork.SocialNetworkIcon.Upload.DbValue
                Else
                    SocialNetwork.SocialNetworkIcon.EditValue = ""
                End If
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    SocialNetwork.SocialNetworkName.HrefValue = ew_UploadPathEx(False, SocialNetwork.SocialNetworkIcon.UploadPath) & IIf(ew_NotEmpty(SocialNetwork.SocialNetworkIcon.EditValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.EditValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.CurrentValue))
                    SocialNetwork.SocialNetworkName.LinkAttrs("target") = "_blank"
                    If SocialNetwork.Export <> "" Then SocialNetwork.SocialNetworkName.HrefValue = ew_ConvertFullUrl(Convert.ToString(SocialNetwork.SocialNetworkName.HrefValue))
                Else
                    SocialNetwork.SocialNetworkName.HrefValue = ""
                End If
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    SocialNetwork.SocialNetworkIcon.HrefValue = ew_UploadPathEx(False, SocialNetwork.SocialNetworkIcon.UploadPath) & IIf(ew_NotEmpty(SocialNetwork.SocialNetworkIcon.EditValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.EditValue), Convert.ToString(SocialNetwork.SocialNetworkIcon.CurrentValue))
                    SocialNetwork.SocialNetworkIcon.LinkAttrs("target") = "_blank"
                    If SocialNetwork.Export <> "" Then SocialNetwork.SocialNetworkIcon.HrefValue = ew_ConvertFullUrl(Convert.ToString(SocialNetwork.SocialNetworkIcon.HrefValue))
                Else
                    SocialNetwork.SocialNetworkIcon.HrefValue = ""
                End If

                ' UserID_Add
                SocialNetwork.UserID_Add.HrefValue = ""

                ' Date_Add
                SocialNetwork.Date_Add.HrefValue = ""
            End If
            ' Field titles are set up only for rows that show input controls.
            If SocialNetwork.RowType = EW_ROWTYPE_ADD OrElse SocialNetwork.RowType = EW_ROWTYPE_EDIT OrElse SocialNetwork.RowType = EW_ROWTYPE_SEARCH Then ' Add/Edit/Search row
                SocialNetwork.SetupFieldTitles()
            End If
            ' Row_Rendered runs for every row type except aggregate initialization.
            If SocialNetwork.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                SocialNetwork.Row_Rendered()
            End If
        End Sub

        ' Validate form
        Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""
            ' Every failed check appends a phrase to gsFormError, and the form is valid only if
            ' gsFormError ends up empty.
            If Not ew_CheckFileType(SocialNetwork.SocialNetworkIcon.Upload.FileName) Then
                ew_AddMessage(gsFormError, Language.Phrase("WrongFileType"))
            End If
            ' Any upload larger than 2000000 is rejected, and that number replaces %s in the
            ' phrase. For example, a size of 2500000 adds the message with 2000000 filled in.
            If SocialNetwork.SocialNetworkIcon.Upload.FileSize > 0 AndAlso SocialNetwork.SocialNetworkIcon.Upload.FileSize > 2000000 Then
                If SocialNetwork.SocialNetworkIcon.Upload.FileSize > 2000000 Then
                    ew_AddMessage(gsFormError, Language.Phrase("MaxFileSize").Replace("%s", Convert.ToString(2000000)))
                End If
            End If
            ' The name is required; an empty posted value adds a message naming the field caption.
            If ew_Empty(SocialNetwork.SocialNetworkName.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & SocialNetwork.SocialNetworkName.FldCaption)
            End If
            ' When the upload action is "3" and no uploaded value is present, the icon is reported
            ' as a missing required field.
            If SocialNetwork.SocialNetworkIcon.Upload.Action = "3" AndAlso IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.Value) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & SocialNetwork.SocialNetworkIcon.FldCaption)
            End If

            ' Return validate result
            Dim bValid As Boolean = ew_Empty(gsFormError)

            ' Call Form Custom Validate event
            Dim sFormCustomError As String = ""
            ' AndAlso means the custom validation runs only when the built-in checks passed. Its
            ' error text is appended either way, and it starts out empty.
            bValid = bValid AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
            Return bValid
        End Function

        ' Add record
        Function AddRow(ByVal RsOld As System.Collections.Specialized.OrderedDictionary) As Boolean
            ' Builds the new row's column dictionary first. Any exception while building it sets
            ' the failure message and returns False before any file or database work.
            Dim bInsertRow As Boolean = False
            Dim bAddRow As Boolean
            Dim rsNew As New OrderedDictionary()
            Try

                ' Field SocialNetworkName
                SocialNetwork.SocialNetworkName.SetDbValue(rsNew, SocialNetwork.SocialNetworkName.CurrentValue, DBNull.Value, False)

                ' Field SocialNetworkIcon
                If SocialNetwork.SocialNetworkIcon.Upload.Action = "1" Then ' Keep
                    ' Action "1" keeps the source record's icon. Without a source row, no icon
                    ' column is added to rsNew at all.
                    If Not RsOld Is Nothing Then
                        rsNew("SocialNetworkIcon") = RsOld("SocialNetworkIcon")
                    End If
                ElseIf SocialNetwork.SocialNetworkIcon.Upload.Action = "2" OrElse SocialNetwork.SocialNetworkIcon.Upload.Action = "3" Then ' Update/Remove
                    ' Actions "2" and "3" store DBNull when nothing was uploaded. Otherwise they
                    ' store a file name derived by ew_UploadFileNameEx from the physical upload
                    ' path and the uploaded name.
                    If IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.Value) Then
                        rsNew("SocialNetworkIcon") = System.DBNull.Value
                    Else
                        rsNew("SocialNetworkIcon") = ew_UploadFileNameEx(ew_UploadPathEx(True, SocialNetwork.SocialNetworkIcon.UploadPath), SocialNetwork.SocialNetworkIcon.Upload.FileName)
                    End If
                End If

                ' Field UserID_Add
                SocialNetwork.UserID_Add.DbValue = CurrentUserID()
                ' The creator and creation time always come from the current user and clock,
                ' whatever was posted for these fields.
                rsNew("UserID_Add") = SocialNetwork.UserID_Add.DbValue

                ' Field Date_Add
                SocialNetwork.Date_Add.DbValue = ew_CurrentDateTime()
                rsNew("Date_Add") = SocialNetwork.Date_Add.DbValue
            Catch e As Exception
                Me.FailureMessage = e.Message
                Return False
            End Try

            ' Call Row Inserting event
            bInsertRow = SocialNetwork.Row_Inserting(RsOld, rsNew)
            ' Row_Inserting can veto the insert. In that case no file is saved and no row is
            ' written.
            If bInsertRow Then
                Try
                    If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.Value) Then
                        ' When the uploaded name equals the stored name, the file is saved with
                        ' True as the last argument and DbValue is cleared, so the delete step
                        ' below skips the file just written.
                        If ew_SameText(SocialNetwork.SocialNetworkIcon.Upload.FileName, SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                            SocialNetwork.SocialNetworkIcon.Upload.SaveToFile(SocialNetwork.SocialNetworkIcon.UploadPath, rsNew("SocialNetworkIcon"), True)
                            SocialNetwork.SocialNetworkIcon.Upload.DbValue = ""
                        Else
                            SocialNetwork.SocialNetworkIcon.Upload.SaveToFile(SocialNetwork.SocialNetworkIcon.UploadPath, rsNew("SocialNetworkIcon"), False)
                        End If
                    End If
                    If SocialNetwork.SocialNetworkIcon.Upload.Action = "2" OrElse SocialNetwork.SocialNetworkIcon.Upload.Action = "3" Then
                        If ew_NotEmpty(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                            ' On replace or remove, the file named by the stored DbValue is
                            ' deleted from the physical upload path, as long as that value is not
                            ' empty.
                            ew_DeleteFile(ew_UploadPathEx(True, SocialNetwork.SocialNetworkIcon.UploadPath) & SocialNetwork.SocialNetworkIcon.Upload.DbValue)
                        End If
                    End If
                    ' The row is inserted only after the file work succeeds. An exception from
                    ' either step becomes the failure message and a False result.
                    SocialNetwork.Insert(rsNew)
                    bAddRow = True
                Catch ex As Exception
                    Me.FailureMessage = ex.Message
                    bAddRow = False
                End Try
            Else
                ' A cancel message set by the hook is shown once and then cleared; otherwise the
                ' generic phrase is used.
                If SocialNetwork.CancelMessage <> "" Then
                    Me.FailureMessage = SocialNetwork.CancelMessage
                    SocialNetwork.CancelMessage = ""
                Else
                    Me.FailureMessage = Language.Phrase("InsertCancelled")
                End If
                bAddRow = False
            End If

            ' Get insert id if necessary
            If bAddRow Then
                ' The new identity is written both to the field and to rsNew, so Row_Inserted sees
                ' the complete row.
                SocialNetwork.SocialNetworkID.DbValue = Conn.GetLastInsertId()
                rsNew("SocialNetworkID") = SocialNetwork.SocialNetworkID.DbValue
            End If

            ' Call Row Inserted event
            If bAddRow Then
                SocialNetwork.Row_Inserted(RsOld, rsNew)
            End If
            ' The upload's session data is removed on every path except the early return from the
            ' first Try, so a later visit starts without a pending file.
            SocialNetwork.SocialNetworkIcon.Upload.RemoveFromSession()
            Return bAddRow
        End Function

        ' Page Load event
        Sub Page_Load()
        End Sub

        ' Page Unload event
        Sub Page_Unload()
        End Sub

        ' Page Redirecting event
        Sub Page_Redirecting(ByRef url As String)
        End Sub

        ' Message Showing event
        ' type = ""|"success"|"failure"
        Sub Message_Showing(ByRef msg As String, ByVal type As String)
        End Sub

        ' Page Data Rendering event
        Sub Page_DataRendering(ByRef header As String)
        End Sub

        ' Page Data Rendered event
        Sub Page_DataRendered(ByRef footer As String)
        End Sub

        ' Form Custom Validate event
        Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            ' Return error message in CustomError
            Return True
        End Function
    End Class
End Class
