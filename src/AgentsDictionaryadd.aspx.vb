Imports System.Data.SqlClient

Partial Public Class AgentsDictionaryadd
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Page object for this request. It is created in Page_Load and stays Nothing if Page_Load
    ''' never ran, which Page_Unload checks before disposing.
    ''' </summary>
    Public AgentsDictionary_add As cAgentsDictionary_add

    ' Page Load event
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Create page object
        AgentsDictionary_add = New cAgentsDictionary_add(Me)
        CurrentPage = AgentsDictionary_add

        ' Page Init
        AgentsDictionary_add.Page_Init()
        ' Page_Init can redirect to login.aspx or to the list page. Response.Redirect with one
        ' argument ends the response, so in those cases this line and Page_Main are not reached.
        Response.Buffer = True

        ' Page Main
        ew_Header(False)
        ' Page_Main handles a posted form or a copy request from the query string, then renders
        ' the add row.
        AgentsDictionary_add.Page_Main()
    End Sub

    ' Page Unload event
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispose calls Page_Terminate with an empty URL. The unload hooks run and the connection
        ' and table objects are disposed, with no redirect.
        If AgentsDictionary_add IsNot Nothing Then AgentsDictionary_add.Dispose()
    End Sub

    ' Page class
    Public Class cAgentsDictionary_add
        Inherits AspNetMakerPage
        Implements IDisposable

        ''' <summary>
        ''' Text for ShowPageHeader. The Page_DataRendering hook can replace it before it is
        ''' written.
        ''' </summary>
        Public PageHeader As String = ""
        Public PageFooter As String = ""

        ' Show Page Header
        Public Sub ShowPageHeader()
            ' The header is copied into a local first. The ByRef hook can then change what is
            ' written without touching the PageHeader field.
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            ' An empty result writes nothing. Otherwise the text is wrapped in a paragraph with
            ' class aspnetmaker.
            If ew_NotEmpty(sHeader) Then ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            ' Same pattern as the header, but the text passes through Page_DataRendered.
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
        End Sub

        ' Table object (AgentsDictionary)
        Public Property AgentsDictionary() As cAgentsDictionary
            Get
                ' The table object is kept on the parent page, so this class and the outer page
                ' share one instance. The constructor creates it only when the parent has none
                ' yet.
                Return ParentPage.AgentsDictionary
            End Get
            Set(ByVal v As cAgentsDictionary)
                ParentPage.AgentsDictionary = v
            End Set
        End Property

        ' Table object (Users)
        Public Property Users() As cUsers
            Get
                Return ParentPage.Users
            End Get
            Set(ByVal v As cUsers)
                ParentPage.Users = v
            End Set
        End Property

        ' Constructor
        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "add"
            m_PageObjName = "AgentsDictionary_add"
            m_PageObjTypeName = "cAgentsDictionary_add"
            ' Language, both table objects and the connection are created only when absent, so an
            ' instance that already exists is reused.
            If Language Is Nothing Then Language = New cLanguage(Me)
            If AgentsDictionary Is Nothing Then AgentsDictionary = New cAgentsDictionary(Me)
            If Users Is Nothing Then Users = New cUsers(Me)
            m_TableName = "AgentsDictionary"
            m_Table = AgentsDictionary
            ' m_Table and CurrentTable both point at the AgentsDictionary object. m_TableName
            ' holds the table name as a string.
            CurrentTable = AgentsDictionary
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        ' Term the Page object
        Public Sub Dispose() Implements IDisposable.Dispose
            Page_Terminate("")
        End Sub

        ' Page Init
        Public Sub Page_Init()

            ' Security check
            Security = New cAdvancedSecurity(Me)
            ' One auto-login attempt is made and then the check repeats. Only if the user is still
            ' not logged in is the URL saved and the user sent to login.aspx.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' The Loading and Loaded events wrap the permission load, so the user level for this
            ' table is in place before CanAdd is read.
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            ' Add rights are required. Without them the current URL is saved and the request
            ' returns to the list page.
            If Not Security.CanAdd Then
                Security.SaveLastUrl()
                Page_Terminate("AgentsDictionarylist.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in session, between its own Loading and
            ' Loaded events.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()
            ' ObjForm must exist before Page_Main, which reads a_add and the x_ fields from it.
            ObjForm = New cFormObj()

            ' Page loading event
            ParentPage.Page_Loading()

            ' Load Page
            Page_Load()
        End Sub

        ' Page_Terminate
        Public Sub Page_Terminate(ByVal url As String)
            ' Teardown runs in this order: the page hook, the parent unload hook, then the
            ' redirect hook (which takes url ByRef and may change it), then the connection and
            ' table objects are disposed before any redirect.
            Page_Unload()
            ParentPage.Page_Unloaded()

            ' Global page terminating event
            Page_Redirecting(url)

            ' Close connection
            Conn.Dispose()
            AgentsDictionary.Dispose()
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(url) Then
                ' Clear drops any buffered output so that only the redirect is sent.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        ' Page main
        Public Sub Page_Main()

            ' Process form if post back
            If ew_NotEmpty(ObjForm.GetValue("a_add")) Then
                ' A posted a_add takes priority over a DictionaryID in the query string. Only "A"
                ' leads to an insert below; any other posted action matches no Select branch, and
                ' the posted values are simply rendered back.
                AgentsDictionary.CurrentAction = ObjForm.GetValue("a_add") ' Get form action
                LoadFormValues() ' Load form values
                If Not ValidateForm() Then
                    ' After failed validation the action becomes "I", so no insert is tried.
                    ' RestoreFormValues moves the posted strings into CurrentValue, so the form
                    ' shows what was typed, with gsFormError as the message.
                    AgentsDictionary.CurrentAction = "I" ' Form error, reset action
                    AgentsDictionary.EventCancelled = True ' Event cancelled
                    RestoreFormValues()
                    FailureMessage = gsFormError
                End If
            ElseIf ew_Get("DictionaryID") <> "" Then
                ' A DictionaryID in the query string starts the form as a copy. Action "C" loads
                ' that row below, and its values prefill the blank form.
                AgentsDictionary.DictionaryID.QueryStringValue = ew_Get("DictionaryID")
                AgentsDictionary.CurrentAction = "C" ' Copy record
            Else
                ' With no post and no key, the form starts empty from LoadDefaultValues.
                AgentsDictionary.CurrentAction = "I" ' Display blank record
                LoadDefaultValues() ' Load default values
            End If

            ' Perform action based on action code
            Select Case AgentsDictionary.CurrentAction
                Case "C" ' Copy an existing record
                    ' LoadRow filters on the DictionaryID taken from the query string. Both "no
                    ' matching row" and a query error send the user back to the list with the
                    ' NoRecord phrase.
                    If Not LoadRow() Then ' Load row based on key
                        FailureMessage = Language.Phrase("NoRecord") ' No record found
                        Page_Terminate("AgentsDictionarylist.aspx") ' No matching record, return to list
                    End If
                Case "A" ' Add new record
                    AgentsDictionary.SendEmail = True ' Send email on add success
                    ' On success the page goes to the table's ReturnUrl. On failure AddRow has
                    ' already set FailureMessage, and the posted values are restored so the form
                    ' re-renders with them.
                    If AddRow() Then ' Add successful
                        SuccessMessage = Language.Phrase("AddSuccess") ' Set up success message
                        Page_Terminate(AgentsDictionary.ReturnUrl) ' Return to caller
                    Else
                        AgentsDictionary.EventCancelled = True ' Event cancelled
                        RestoreFormValues() ' Add failed, restore form values
                    End If
            End Select

            ' Render row
            AgentsDictionary.RowType = EW_ROWTYPE_ADD ' Render add type
            ' Attributes are reset and the row is rendered on every path that does not redirect,
            ' including failed validation and a failed insert.
            AgentsDictionary.ResetAttrs()
            RenderRow()
        End Sub

        ' Load default values
        Sub LoadDefaultValues()
            ' Each field starts as DBNull, with OldValue set to the same DBNull, so a blank form
            ' has no old value that differs from the current one.
            AgentsDictionary.AgentID.CurrentValue = DBNull.Value
            AgentsDictionary.AgentID.OldValue = AgentsDictionary.AgentID.CurrentValue
            AgentsDictionary.LanguageID.CurrentValue = DBNull.Value
            AgentsDictionary.LanguageID.OldValue = AgentsDictionary.LanguageID.CurrentValue
            AgentsDictionary.AgentName.CurrentValue = DBNull.Value
            AgentsDictionary.AgentName.OldValue = AgentsDictionary.AgentName.CurrentValue
        End Sub

        ' Load form values
        Sub LoadFormValues()
            ' A field flagged FldIsDetailKey is not taken from the post and keeps its value. Form
            ' field names are the column names with an x_ prefix.
            If Not AgentsDictionary.AgentID.FldIsDetailKey Then AgentsDictionary.AgentID.FormValue = ObjForm.GetValue("x_AgentID")
            If Not AgentsDictionary.LanguageID.FldIsDetailKey Then AgentsDictionary.LanguageID.FormValue = ObjForm.GetValue("x_LanguageID")
            If Not AgentsDictionary.AgentName.FldIsDetailKey Then AgentsDictionary.AgentName.FormValue = ObjForm.GetValue("x_AgentName")
        End Sub

        ' Restore form values
        Sub RestoreFormValues()
            ' FormValue holds the raw posted strings. Copying them into CurrentValue lets
            ' RenderRow encode and show them again.
            AgentsDictionary.AgentID.CurrentValue = AgentsDictionary.AgentID.FormValue
            AgentsDictionary.LanguageID.CurrentValue = AgentsDictionary.LanguageID.FormValue
            AgentsDictionary.AgentName.CurrentValue = AgentsDictionary.AgentName.FormValue
        End Sub

        ' Load row based on key values
        Function LoadRow() As Boolean
            ' KeyFilter is built from the key field. Row_Selecting receives the filter before it
            ' becomes CurrentFilter, which shapes AgentsDictionary.SQL.
            Dim sFilter As String = AgentsDictionary.KeyFilter
            AgentsDictionary.Row_Selecting(sFilter) ' Call Row Selecting event
            AgentsDictionary.CurrentFilter = sFilter
            Try
                Dim dr As SqlDataReader = Conn.GetTempDataReader(AgentsDictionary.SQL)
                ' Only the first row is read. Any exception is caught and reported as "no row",
                ' and Finally closes the temporary reader on every path, including the early
                ' Return.
                If Not dr.Read() Then Return False ' No record found
                LoadRowValues(dr)
                Return True
            Catch
                Return False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Sub LoadRowValues(ByVal dr As SqlDataReader)
            ' Row_Selected sees the row dictionary before its values are copied. Columns are read
            ' by name into each field's DbValue, including the DictionaryID key.
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            AgentsDictionary.Row_Selected(row)
            AgentsDictionary.DictionaryID.DbValue = row("DictionaryID")
            AgentsDictionary.AgentID.DbValue = row("AgentID")
            AgentsDictionary.LanguageID.DbValue = row("LanguageID")
            AgentsDictionary.AgentName.DbValue = row("AgentName")
        End Sub

        ' Render row values based on field settings
        Sub RenderRow()

            ' Call Row_Rendering event
            AgentsDictionary.Row_Rendering()
            ' Only add-type rows get edit values, and Page_Main always sets that type before
            ' calling. Each EditValue is the HTML-encoded CurrentValue, and custom attributes are
            ' cleared first.
            If AgentsDictionary.RowType = EW_ROWTYPE_ADD Then ' Add row

                ' AgentID
                AgentsDictionary.AgentID.EditCustomAttributes = ""
                AgentsDictionary.AgentID.EditValue = ew_HtmlEncode(AgentsDictionary.AgentID.CurrentValue)

                ' LanguageID
                AgentsDictionary.LanguageID.EditCustomAttributes = ""
                AgentsDictionary.LanguageID.EditValue = ew_HtmlEncode(AgentsDictionary.LanguageID.CurrentValue)

                ' AgentName
                AgentsDictionary.AgentName.EditCustomAttributes = ""
                AgentsDictionary.AgentName.EditValue = ew_HtmlEncode(AgentsDictionary.AgentName.CurrentValue)
                AgentsDictionary.SetupFieldTitles()
            End If
            AgentsDictionary.Row_Rendered()
        End Sub

        ' Validate form
        Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""
            ' AgentID has no server-side check here. LanguageID is required and must pass
            ' ew_CheckInteger, and AgentName is required. Each failure appends a message to
            ' gsFormError.
            If ew_Empty(AgentsDictionary.LanguageID.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & AgentsDictionary.LanguageID.FldCaption)
            End If
            If Not ew_CheckInteger(AgentsDictionary.LanguageID.FormValue) Then
                ew_AddMessage(gsFormError, AgentsDictionary.LanguageID.FldErrMsg)
            End If
            If ew_Empty(AgentsDictionary.AgentName.FormValue) Then
                ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & AgentsDictionary.AgentName.FldCaption)
            End If

            ' Return validate result
            Dim bValid As Boolean = ew_Empty(gsFormError)

            ' Call Form Custom Validate event
            Dim sFormCustomError As String = ""
            ' Because of AndAlso, Form_CustomValidate runs only when the built-in checks passed.
            ' Example: LanguageID "abc" with AgentName "x" adds LanguageID's FldErrMsg, bValid
            ' becomes False, and the hook is skipped. Any custom message is still appended.
            bValid = bValid AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
            Return bValid
        End Function

        ' Add record
        Function AddRow() As Boolean
            ' bAddRow becomes True only after Insert returns without throwing.
            Dim bAddRow As Boolean = False
            Dim rsNew As New OrderedDictionary()
            ' Each field copies its CurrentValue into rsNew, with DBNull as the third argument and
            ' False as the fourth. DictionaryID is not set here; its value is read back from the
            ' connection after the insert.
            AgentsDictionary.AgentID.SetDbValue(rsNew, AgentsDictionary.AgentID.CurrentValue, DBNull.Value, False)
            AgentsDictionary.LanguageID.SetDbValue(rsNew, AgentsDictionary.LanguageID.CurrentValue, DBNull.Value, False)
            AgentsDictionary.AgentName.SetDbValue(rsNew, AgentsDictionary.AgentName.CurrentValue, DBNull.Value, False)

            ' Call Row Inserting event
            If AgentsDictionary.Row_Inserting(Nothing, rsNew) Then
                Try
                    AgentsDictionary.Insert(rsNew)
                    bAddRow = True
                Catch ex As Exception
                    ' An insert error becomes the failure message, and bAddRow stays False, so
                    ' Page_Main restores the posted values.
                    FailureMessage = ex.Message
                End Try
            ElseIf AgentsDictionary.CancelMessage <> "" Then
                FailureMessage = AgentsDictionary.CancelMessage
                AgentsDictionary.CancelMessage = ""
            Else
                FailureMessage = Language.Phrase("InsertCancelled")
            End If

            ' Get insert id, call Row Inserted event
            If bAddRow Then
                ' The new key is read back right after the insert and stored in rsNew, so
                ' Row_Inserted sees the full row including DictionaryID.
                AgentsDictionary.DictionaryID.DbValue = Conn.GetLastInsertId()
                rsNew("DictionaryID") = AgentsDictionary.DictionaryID.DbValue
                AgentsDictionary.Row_Inserted(Nothing, rsNew)
            End If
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
