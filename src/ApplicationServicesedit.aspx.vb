' Shows and saves the edit form for one ApplicationServices record. The outer page builds the
' nested page object, which first checks login and edit rights. Page_Main then takes the key from
' the query string and picks an action: on a plain request ("I") it loads the row for display, and
' on a post carrying a_edit ("U") it loads, validates and saves the submitted values. Data moves
' through the table object's fields: LoadFormValues fills FormValue, LoadRow fills DbValue,
' RestoreFormValues lays posted values over a reloaded row, and RenderRow turns current values
' into edit values. Messages live in session so they survive a redirect, and Page_Terminate
' releases the connection and table objects before redirecting.
Imports System.Collections.Specialized
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class ApplicationServicesedit
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Created anew by Page_Load on each request and disposed by Page_Unload, so it lives for a
    ''' single request.
    ''' </summary>
    Public ApplicationServices_edit As cApplicationServices_edit

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Create page object
        ApplicationServices_edit = New cApplicationServices_edit(Me)
        ' CurrentPage is assigned before Page_Init runs, so anything that reads CurrentPage during
        ' the security checks and form setup finds this page object.
        CurrentPage = ApplicationServices_edit

        ' Page Init
        ApplicationServices_edit.Page_Init()
        ' Output is buffered before the header is written, so a later redirect from Page_Terminate
        ' can clear what was written and send only the redirect.
        Response.Buffer = True
        ew_Header(False)
        ApplicationServices_edit.Page_Main()
    End Sub

    '
    ' Page Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispose calls Page_Terminate with an empty URL, so this releases the connection and
        ' table objects without redirecting.
        If (ApplicationServices_edit IsNot Nothing) Then
            ApplicationServices_edit.Dispose()
        End If
    End Sub

    '
    ' Page class
    '    
    Public Class cApplicationServices_edit
        Inherits AspNetMakerPage
        Implements IDisposable

        ''' <summary>
        ''' Working variables that RenderRow reuses when it builds and reads the ApplicationID
        ''' lookup query; their values mean nothing between calls.
        ''' </summary>
        Private RsWrk As ArrayList
        Private drWrk As DbDataReader
        Private sSqlWrk As String
        Private sWhereWrk As String
        Private sFilterWrk As String
        Private arwrk As String()
        Private alwrk As ArrayList
        Private odwrk As OrderedDictionary
        Private armultiwrk As String()

        ' Page header and footer
        Public PageHeader As String = ""
        ''' <summary>
        ''' Both stay empty unless they are set or changed by the Page_DataRendering or
        ''' Page_DataRendered hooks, and the Show methods write nothing for an empty value.
        ''' </summary>
        Public PageFooter As String = ""
        Public DbMasterFilter As String
        Public DbDetailFilter As String

        ' Properties
        Public Overloads Property Message() As String
            Get
                Return CStr(ew_Session("Travel_System_Centralized_Message"))
            End Get
            Set(ByVal v As String)
                ' The setter does not simply store v: it passes the text already in session, with
                ' Convert.ToString turning a missing entry into an empty string, together with v
                ' to ew_AddMessage, and then writes back whatever that leaves in sMessage.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Message") = sMessage
            End Set
        End Property

        Public Overloads Property FailureMessage() As String
            Get
                Return CStr(ew_Session("Travel_System_Centralized_Failure_Message"))
            End Get
            Set(ByVal v As String)
                ' Same read, combine and store pattern as Message, kept under the failure-message
                ' session key.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Failure_Message") = sMessage
            End Set
        End Property

        Public Overloads Property SuccessMessage() As String
            Get
                Return CStr(ew_Session("Travel_System_Centralized_Success_Message"))
            End Get
            Set(ByVal v As String)
                ' Same read, combine and store pattern as Message, kept under the success-message
                ' session key.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Success_Message") = sMessage
            End Set
        End Property

        '
        ' Message display
        '
        Public Overloads Sub ShowMessage()
            Dim sMessage As String
            ' Each of the three kinds is read from session, passed to Message_Showing, which may
            ' rewrite it through ByRef, written inside its own CSS class, and cleared only if
            ' something was written, so each message appears once.
            sMessage = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ' Cleared straight in session because assigning "" through the Message setter
                ' would pass it to ew_AddMessage instead of storing it as given.
                ew_Session("Travel_System_Centralized_Message") = ""
            End If
            sMessage = SuccessMessage
            Message_Showing(sMessage, "success")
            If ew_NotEmpty(sMessage) Then
                ew_Write("<p class=""ewSuccessMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = ""
            End If
            sMessage = FailureMessage
            Message_Showing(sMessage, "failure")
            If ew_NotEmpty(sMessage) Then
                ew_Write("<p class=""ewErrorMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = ""
            End If
        End Sub

        '
        ' Show Page Header
        '
        Public Sub ShowPageHeader()
            Dim sHeader As String = PageHeader
            ' Page_DataRendering gets the header by reference, so the hook can supply or change
            ' the text before the empty check.
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ' Header exists, display
                ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
            End If
        End Sub

        '
        ' Show Page Footer
        '
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            ' Page_DataRendered gets the footer by reference, so the hook can supply or change the
            ' text before the empty check.
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ' Footer exists, display
                ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
            End If
        End Sub

        '
        ' Validate page request
        '
        Public Function IsPageRequest() As Boolean
            ' When the table carries a token in URLs, a request belongs to this page only if its
            ' "t" value equals TableVar. A non-empty query-string "t" is checked after the form
            ' value and overrides it: a form t equal to TableVar with a different query t gives
            ' False. Without the token setting, every request is accepted.
            If (ApplicationServices.UseTokenInUrl) Then
                Dim bPageRequest As Boolean = False
                If (Me.ObjForm IsNot Nothing) Then
                    bPageRequest = (ApplicationServices.TableVar = Me.ObjForm.GetValue("t"))
                End If
                If (ew_Get("t") <> "") Then
                    bPageRequest = (ApplicationServices.TableVar = ew_Get("t"))
                End If
                Return bPageRequest
            Else
                Return True
            End If
        End Function

        '
        ' Current page URL
        '
        Public ReadOnly Property PageUrl() As String
            Get
                ' The result always ends in "?" or "&", so callers can append name=value pairs
                ' directly, for example page.aspx?t=<TableVar>& when the token is on.
                Dim sUrl As String = ew_CurrentPage() & "?"
                If (ApplicationServices.UseTokenInUrl) Then
                    sUrl &= "t=" & ApplicationServices.TableVar & "&"
                End If
                Return sUrl
            End Get
        End Property

        '
        ' Page object name
        '
        Public Shadows ReadOnly Property AspNetPage() As ApplicationServicesedit
            Get
                Return CType(m_ParentPage, ApplicationServicesedit)
            End Get
        End Property
        ''' <summary>
        ''' The table object is stored on the parent page, so the outer page and this page object
        ''' share one instance; Users works the same way.
        ''' </summary>
        Public Shadows Property ApplicationServices() As cApplicationServices
            Get
                Return Me.ParentPage.ApplicationServices
            End Get
            Set(ByVal Value As cApplicationServices)
                Me.ParentPage.ApplicationServices = Value
            End Set
        End Property
        Public Shadows Property Users() As cUsers
            Get
                Return Me.ParentPage.Users
            End Get
            Set(ByVal Value As cUsers)
                Me.ParentPage.Users = Value
            End Set
        End Property

        '
        ' Page class constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)

            ' Initialize parent and page
            m_ParentPage = APage
            ' The page object is its own m_Page, while m_ParentPage holds the outer web page whose
            ' properties store the shared objects.
            m_Page = Me

            ' Page ID
            m_PageID = "edit"

            ' Page object name
            m_PageObjName = "ApplicationServices_edit"

            ' Page object type name
            m_PageObjTypeName = "cApplicationServices_edit"

            ' Initialize table object
            If (Me.Language Is Nothing) Then
                Me.Language = New cLanguage(Me)
            End If
            ' Language, table and Users objects are created only when none exist yet, so an
            ' instance already held by the parent page is reused rather than replaced.
            If (ApplicationServices Is Nothing) Then
                ApplicationServices = New cApplicationServices(Me)
            End If
            If (Users Is Nothing) Then
                Users = New cUsers(Me)
            End If

            ' Table name
            m_TableName = "ApplicationServices"

            ' Table object
            m_Table = ApplicationServices
            ' m_Table and CurrentTable both point to the same shared ApplicationServices object
            ' that every method below reads and writes.
            CurrentTable = ApplicationServices

            ' Initialize connection
            If (Me.Conn Is Nothing) Then
                ' The connection is created only if missing and is disposed in Page_Terminate.
                Me.Conn = New cConnection
            End If

        End Sub

        '
        ' Initialize page object when first instantiated
        '
        Public Sub Page_Init()

            ' Security
            Security = New cAdvancedSecurity(Me)
            ' Auto-login is tried only for a visitor who is not logged in. If that still fails,
            ' the current URL is saved and Page_Terminate redirects to login. Response.Redirect
            ' ends the response, so later checks run only for visitors who passed the earlier
            ' ones.
            If (Not Security.IsLoggedIn()) Then
                Security.AutoLogin()
            End If
            If (Not Security.IsLoggedIn()) Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' Permissions for this table are loaded between the two hook calls, and login is
            ' checked again afterward because the loading step comes between the checks.
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            If (Not Security.IsLoggedIn()) Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A logged-in user without edit rights is sent back to the list page, with the current
            ' URL saved first.
            If (Not Security.CanEdit) Then
                Security.SaveLastUrl()
                Page_Terminate("ApplicationServiceslist.aspx")
            End If
            Security.UserID_Loading() ' Load user id
            ' The user ID is loaded only for a logged-in session, but both UserID hooks always
            ' run.
            If (Security.IsLoggedIn()) Then
                Security.LoadUserID()
            End If
            Security.UserID_Loaded()

            ' Create form object
            ObjForm = New cFormObj
            ' The form object must exist before Page_Main, which reads a_edit and the x_ fields
            ' from it.
            ParentPage.Page_Loading() ' Page loading event, in Userfn*.vb

            ' Page Load
            Page_Load()
        End Sub

        '
        ' Page terminate
        '
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Terminating with an empty URL runs the unload hooks and disposes resources without
            ' any redirect.
            Page_Terminate("")
        End Sub
        Public Sub Page_Terminate(ByVal url As String)

            ' Page unload event
            Page_Unload()
            ' The order is fixed: the page and application unload hooks run first, then
            ' Page_Redirecting may change the target, which it receives ByRef, then the connection
            ' and table objects are disposed, and only then does the redirect happen.
            ParentPage.Page_Unloaded() ' Page unloaded event, in Userfn*.vb

            ' Page Redirecting event
            Page_Redirecting(url)

            ' Close connection
            Conn.Dispose()
            ApplicationServices.Dispose()
            Users.Dispose()
            ' Go to url if specified
            If ew_NotEmpty(url) Then
                ' Clear drops any buffered output so the client receives only the redirect.
                System.Web.HttpContext.Current.Response.Clear()
                System.Web.HttpContext.Current.Response.Redirect(url)
            End If
        End Sub
        '
        ' Page main
        '
        Public Sub Page_Main()

            ' Load key from QueryString
            If (ew_Get("ApplicationServiceID") <> "") Then
                ' The record key comes from the query string. The row is loaded using this key on
                ' a plain request and updated using it on a post.
                ApplicationServices.ApplicationServiceID.QueryStringValue = ew_Get("ApplicationServiceID")
            End If
            ' A non-empty a_edit field marks a post of the edit form, and its value becomes the
            ' action. If validation fails, the action is reset to empty, so neither Select branch
            ' runs and the form is simply rendered again with the posted values.
            If (ObjForm.GetValue("a_edit") <> "") Then
                ' Process form
                ApplicationServices.CurrentAction = ObjForm.GetValue("a_edit") ' Get form action
                LoadFormValues() ' Get form values
                ' Validate form
                If Not ValidateForm() Then
                    ApplicationServices.CurrentAction = "" ' Form error, reset action
                    FailureMessage = gsFormError
                    ApplicationServices.EventCancelled = True ' Event cancelled
                    ' Reloads the stored row, then lays the posted values over it, so the form
                    ' shows what the user typed next to the failure message.
                    RestoreFormValues()
                End If
            Else
                ' Without a posted action the page only displays the record.
                ApplicationServices.CurrentAction = "I" ' Display record
            End If
            ' An empty key sends the user back to the list before any record is looked up.
            If ew_Empty(ApplicationServices.ApplicationServiceID.CurrentValue) Then
                Page_Terminate("ApplicationServiceslist.aspx") ' Invalid key, return to list
            End If

            ' Perform action based on action code
            Dim sReturnUrl As String
            Select Case ApplicationServices.CurrentAction
                Case "I" ' Get a record to display
                    ' A key that matches no row leaves a "NoRecord" failure message in session,
                    ' which then shows on the list page.
                    If Not LoadRow() Then ' Load record based on key
                        FailureMessage = Language.Phrase("NoRecord") ' No record found
                        Page_Terminate("ApplicationServiceslist.aspx") ' No matching record, return to list
                    End If
                Case "U" ' Update
                    ' Set before EditRow so the table object carries the flag during this update.
                    ApplicationServices.SendEmail = True ' Send email on update
                    If EditRow() Then ' Update Record based on key
                        SuccessMessage = Language.Phrase("UpdateSuccess")
                        ' Get return URL
                        sReturnUrl = ApplicationServices.ReturnUrl
                        Page_Terminate(sReturnUrl)
                    Else
                        ' A failed save keeps the user on this page; EditRow has already put any
                        ' error text into FailureMessage.
                        ApplicationServices.EventCancelled = True ' Event cancelled
                        RestoreFormValues() 'Restore form values
                    End If

            End Select

            ' Render the record
            ApplicationServices.RowType = EW_ROWTYPE_EDIT ' Render as Edit
            ' Attributes are reset before rendering so no attribute values from an earlier render
            ' carry into this one.
            ApplicationServices.ResetAttrs()
            RenderRow()
        End Sub

        '
        ' Get Upload Files
        '
        Public Sub GetUploadFiles()
            ' Points the form reader at index 0 to read a_confirm, then puts back the caller's
            ' index, so ObjForm is left as it was found.
            Dim bPostBack As Boolean

            ' Get form index
            Dim CurIndex As Integer = ObjForm.Index
            ObjForm.Index = 0
            ' Check if post back
            bPostBack = ew_NotEmpty(ObjForm.GetValue("a_confirm"))

            ' Restore form index
            ObjForm.Index = CurIndex
        End Sub

        '
        ' Load form values
        '
        Public Sub LoadFormValues()

            ' Load from form
            If Not ApplicationServices.ApplicationID.FldIsDetailKey Then
                ' Fields marked as detail keys are skipped so posted data cannot replace them;
                ' each input is named "x_" followed by the field name.
                ApplicationServices.ApplicationID.FormValue = ObjForm.GetValue("x_ApplicationID")
            End If
            If Not ApplicationServices.ServiceName.FldIsDetailKey Then
                ApplicationServices.ServiceName.FormValue = ObjForm.GetValue("x_ServiceName")
            End If
            If Not ApplicationServices.ServiceDescription.FldIsDetailKey Then
                ApplicationServices.ServiceDescription.FormValue = ObjForm.GetValue("x_ServiceDescription")
            End If
            If Not ApplicationServices.ApplicationServiceID.FldIsDetailKey Then
                ApplicationServices.ApplicationServiceID.FormValue = ObjForm.GetValue("x_ApplicationServiceID")
            End If
        End Sub

        '
        ' Restore form values
        '
        Public Sub RestoreFormValues()
            ' LoadRow first refills the fields from the stored record, and its result is not
            ' checked. The four posted values then replace the current values, so user input wins
            ' over the database for these fields.
            LoadRow()
            ApplicationServices.ApplicationID.CurrentValue = ApplicationServices.ApplicationID.FormValue
            ApplicationServices.ServiceName.CurrentValue = ApplicationServices.ServiceName.FormValue
            ApplicationServices.ServiceDescription.CurrentValue = ApplicationServices.ServiceDescription.FormValue
            ApplicationServices.ApplicationServiceID.CurrentValue = ApplicationServices.ApplicationServiceID.FormValue
        End Sub

        '
        ' Load row based on key values
        '
        Public Function LoadRow() As Boolean
            Dim rs As SqlDataReader = Nothing
            ' Row_Selecting is called with the key filter before it is assigned to CurrentFilter,
            ' and the SQL text is read only after that assignment.
            Dim sFilter As String = ApplicationServices.KeyFilter
            ApplicationServices.Row_Selecting(sFilter)

            ' Call Row Selecting event
            ApplicationServices.CurrentFilter = sFilter
            Dim sSql As String = ApplicationServices.SQL
            Try
                rs = Conn.GetTempDataReader(sSql)
                ' Only the first row is read; no row means False, and FailureMessage is left for
                ' the caller to set.
                If Not rs.Read() Then
                    Return False
                End If
                LoadRowValues(rs) ' Load row values
                Return True
            Catch
                ' Any exception also gives False. The Finally block closes the temporary reader on
                ' every path, including both early returns.
                Return False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        '
        ' Load row values from recordset
        '
        Public Sub LoadRowValues(ByRef dr As SqlDataReader)
            If dr Is Nothing Then Exit Sub
            ' Row_Selected receives the same dictionary that is read right after, so changes the
            ' hook makes to it show up in the DbValue assignments.
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            ApplicationServices.Row_Selected(row)
            ApplicationServices.ApplicationServiceID.DbValue = row("ApplicationServiceID")
            ApplicationServices.ApplicationID.DbValue = row("ApplicationID")
            ApplicationServices.ServiceName.DbValue = row("ServiceName")
            ApplicationServices.ServiceDescription.DbValue = row("ServiceDescription")
        End Sub

        '
        ' Render row values based on field settings
        '
        Public Sub RenderRow()

            ' Call Row Rendering event
            ApplicationServices.Row_Rendering()

            ' Only the view and edit row types fill values here. Page_Main always renders as edit,
            ' so the view branch runs only when RowType has been set to view.
            If ApplicationServices.RowType = EW_ROWTYPE_VIEW Then ' View Row

                ' ApplicationID
                If ew_NotEmpty(ApplicationServices.ApplicationID.CurrentValue) Then
                    ' In a view row the ApplicationID is shown as the matching ApplicationName; if
                    ' no Application row matches, the raw ID is shown; an empty ID shows as
                    ' DBNull.
                    sFilterWrk = "[ApplicationID] = " & ew_AdjustSql(ApplicationServices.ApplicationID.CurrentValue) & ""
                    sSqlWrk = "SELECT [ApplicationName] FROM [dbo].[Application]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        ' Joins each filter in brackets with AND; with one filter "[ApplicationID]
                        ' = 5" the result is " WHERE ([ApplicationID] = 5)".
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If

                    If sWhereWrk <> "" Then sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    sSqlWrk = sSqlWrk & " ORDER BY [ApplicationName] Asc"
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        ApplicationServices.ApplicationID.ViewValue = drWrk("ApplicationName")
                    Else
                        ApplicationServices.ApplicationID.ViewValue = ApplicationServices.ApplicationID.CurrentValue
                    End If
                    ' The temporary reader is closed before the remaining fields are rendered.
                    Conn.CloseTempDataReader()
                Else
                    ApplicationServices.ApplicationID.ViewValue = System.DBNull.Value
                End If
                ApplicationServices.ApplicationID.ViewCustomAttributes = ""

                ' ServiceName
                ApplicationServices.ServiceName.ViewValue = ApplicationServices.ServiceName.CurrentValue
                ApplicationServices.ServiceName.ViewCustomAttributes = ""

                ' ServiceDescription
                ApplicationServices.ServiceDescription.ViewValue = ApplicationServices.ServiceDescription.CurrentValue
                ApplicationServices.ServiceDescription.ViewCustomAttributes = ""

                ' ApplicationID
                ApplicationServices.ApplicationID.LinkCustomAttributes = ""
                ApplicationServices.ApplicationID.HrefValue = ""
                ApplicationServices.ApplicationID.TooltipValue = ""

                ' ServiceName
                ApplicationServices.ServiceName.LinkCustomAttributes = ""
                ApplicationServices.ServiceName.HrefValue = ""
                ApplicationServices.ServiceName.TooltipValue = ""

                ' ServiceDescription
                ApplicationServices.ServiceDescription.LinkCustomAttributes = ""
                ApplicationServices.ServiceDescription.HrefValue = ""
                ApplicationServices.ServiceDescription.TooltipValue = ""
            ElseIf ApplicationServices.RowType = EW_ROWTYPE_EDIT Then ' Edit Row

                ' ApplicationID
                ApplicationServices.ApplicationID.EditCustomAttributes = ""
                sFilterWrk = "" ' if user chooses all options no need for where clause filter
                ' Column positions matter. Position 0 holds the option value and position 1 the
                ' display text, the same keys "0" and "1" that the placeholder row below uses.
                sSqlWrk = "SELECT [ApplicationID], [ApplicationName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[Application]"
                sWhereWrk = ""
                If sFilterWrk <> "" Then
                    If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                    sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                End If

                ' With the filter empty no WHERE clause is added, so every Application row is
                ' offered, sorted by name.
                If sWhereWrk <> "" Then sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                sSqlWrk = sSqlWrk & " ORDER BY [ApplicationName] Asc"
                alwrk = Conn.GetRows(sSqlWrk)
                ' A placeholder entry is put first, with empty value "0" and the "PleaseSelect"
                ' text "1", so the list starts on a blank choice; ValidateForm rejects an empty
                ' ApplicationID, so leaving it selected fails validation.
                alwrk.Insert(0, New OrderedDictionary)
                CType(alwrk(0), OrderedDictionary).Add("0", "")
                CType(alwrk(0), OrderedDictionary).Add("1", Language.Phrase("PleaseSelect"))
                ApplicationServices.ApplicationID.EditValue = alwrk

                ' ServiceName
                ApplicationServices.ServiceName.EditCustomAttributes = ""
                ' Values are HTML-encoded because they go into the markup of the edit inputs.
                ApplicationServices.ServiceName.EditValue = ew_HtmlEncode(ApplicationServices.ServiceName.CurrentValue)

                ' ServiceDescription
                ApplicationServices.ServiceDescription.EditCustomAttributes = ""
                ApplicationServices.ServiceDescription.EditValue = ew_HtmlEncode(ApplicationServices.ServiceDescription.CurrentValue)

                ' Edit refer script
                ' ApplicationID

                ApplicationServices.ApplicationID.HrefValue = ""

                ' ServiceName
                ApplicationServices.ServiceName.HrefValue = ""

                ' ServiceDescription
                ApplicationServices.ServiceDescription.HrefValue = ""
            End If
            ' Field titles are set up only for add, edit and search rows.
            If ApplicationServices.RowType = EW_ROWTYPE_ADD OrElse ApplicationServices.RowType = EW_ROWTYPE_EDIT OrElse ApplicationServices.RowType = EW_ROWTYPE_SEARCH Then ' Add / Edit / Search row
                ApplicationServices.SetupFieldTitles()
            End If

            ' Call Row Rendered event
            If ApplicationServices.RowType <> EW_ROWTYPE_AGGREGATEINIT Then 'Do Not call ROw_Rendered event for Export Record (performance)
                ApplicationServices.Row_Rendered()
            End If
        End Sub

        '
        ' Validate form
        '
        Public Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""

            ' gsFormError is reset above because it is shared. Each empty required field adds one
            ' message with its caption; for example, empty ServiceName and ServiceDescription add
            ' two messages and the form is invalid.
            If ew_Empty(ApplicationServices.ApplicationID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & ApplicationServices.ApplicationID.FldCaption)
            End If
            If ew_Empty(ApplicationServices.ServiceName.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & ApplicationServices.ServiceName.FldCaption)
            End If
            If ew_Empty(ApplicationServices.ServiceDescription.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & ApplicationServices.ServiceDescription.FldCaption)
            End If

            ' Return validate result
            Dim bValid As Boolean = ew_Empty(gsFormError)

            ' Call Form_CustomValidate event
            Dim sFormCustomError As String = ""
            ' AndAlso means Form_CustomValidate runs only when the built-in checks pass. Its error
            ' text is added in either case, and it is still empty when the hook did not run.
            bValid = bValid AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
            Return bValid
        End Function

        '
        ' Update record based on key values
        '
        Public Function EditRow() As Boolean
            ' The record is read again by key so the old values can be given to the update hooks;
            ' rsnew receives only what SetDbValue adds for each field, with that field's ReadOnly
            ' flag passed along.
            Dim bUpdateRow As Boolean = False
            Dim rs As SqlDataReader = Nothing, rsnew As OrderedDictionary = Nothing
            Dim rsold As OrderedDictionary = Nothing

            ' Load old record
            rsnew = New OrderedDictionary
            Dim sFilter As String = ApplicationServices.KeyFilter
            ApplicationServices.CurrentFilter = sFilter
            Dim sSql As String = ApplicationServices.SQL
            Try
                ' GetDataReader is used here instead of the temporary reader, so every path below
                ' closes rs itself.
                rs = Conn.GetDataReader(sSql)
            Catch ex As Exception
                FailureMessage = ex.Message
                If rs IsNot Nothing Then rs.Close()
                Return False
            End Try
            ' A key that no longer matches a row gives False with no failure message set here.
            If Not rs.Read() Then
                rs.Close()
                Return False
            Else
                Try
                    rsold = Conn.GetRow(rs)

                    ' ApplicationID
                    ApplicationServices.ApplicationID.SetDbValue(rsnew, ApplicationServices.ApplicationID.CurrentValue, 0, ApplicationServices.ApplicationID.ReadOnly)

                    ' ServiceName
                    ApplicationServices.ServiceName.SetDbValue(rsnew, ApplicationServices.ServiceName.CurrentValue, "", ApplicationServices.ServiceName.ReadOnly)

                    ' ServiceDescription
                    ApplicationServices.ServiceDescription.SetDbValue(rsnew, ApplicationServices.ServiceDescription.CurrentValue, System.DBNull.Value, ApplicationServices.ServiceDescription.ReadOnly)
                Catch ex As Exception
                    FailureMessage = ex.Message
                    rs.Close()
                    Return False
                End Try
                rs.Close()
            End If

            ' Call Row Updating event
            If ApplicationServices.Row_Updating(rsold, rsnew) Then
                If rsnew.Count > 0 Then
                    Try
                        bUpdateRow = (ApplicationServices.Update(rsnew) > 0) ' Update
                    Catch ex As Exception
                        FailureMessage = ex.Message
                        Return False
                    End Try
                Else
                    bUpdateRow = True ' No field to update
                End If
            Else
                ' A cancel message from the table object is used once and then cleared; without
                ' one the generic "UpdateCancelled" text is shown.
                If ApplicationServices.CancelMessage <> "" Then
                    FailureMessage = ApplicationServices.CancelMessage
                    ApplicationServices.CancelMessage = ""
                Else
                    FailureMessage = Language.Phrase("UpdateCancelled")
                End If
                bUpdateRow = False
            End If

            ' Call Row Updated event
            If bUpdateRow Then
                ' Row_Updated runs only after a successful save and receives the same old and new
                ' dictionaries that Row_Updating saw.
                ApplicationServices.Row_Updated(rsold, rsnew)
            End If
            Return bUpdateRow
        End Function

        ' Page Load event
        Public Sub Page_Load()

            ' Write your page load codes here
        End Sub

        ' Page Unload event
        Public Sub Page_Unload()

            ' Write your page unload codes here
        End Sub

        ' Page Redirecting event
        Public Sub Page_Redirecting(ByRef url As String)

            ' Write your page redirect codes here
        End Sub

        ' Message Showing event
        ' Type = "" | "success" | "failure" | "warning"
        Public Sub Message_Showing(ByRef msg As String, ByVal type As String)

            ' Modify message here
        End Sub

        ' Page Render event
        Public Sub Page_DataRendering(ByRef header As String)

            ' Modify header here
        End Sub

        ' Page Data Rendered event
        Public Sub Page_DataRendered(ByRef footer As String)

            ' Modify footer here
        End Sub

        ' Form Custom Validate event
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            ' Return error message in CustomError
            Return True
        End Function
    End Class

End Class
