Imports System.Data.SqlClient

Partial Public Class AgentsDictionaryedit
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Page object for this request, created in Page_Load. Page_Unload disposes it only if it was
    ''' created.
    ''' </summary>
    Public AgentsDictionary_edit As cAgentsDictionary_edit

    ' Page Load
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Page Init
        AgentsDictionary_edit = New cAgentsDictionary_edit(Me)
        CurrentPage = AgentsDictionary_edit
        AgentsDictionary_edit.Page_Init()
        ' This point is reached only if Page_Init did not redirect to login.aspx or the list page,
        ' since a one-argument redirect ends the response.
        Response.Buffer = True

        ' Page Main
        ew_Header(False)
        ' Page_Main loads or updates the record named by DictionaryID and renders it as an edit
        ' row.
        AgentsDictionary_edit.Page_Main()
    End Sub

    ' Page Unload
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispose ends the page through Page_Terminate with an empty URL, so objects are released
        ' without a redirect.
        If AgentsDictionary_edit IsNot Nothing Then AgentsDictionary_edit.Dispose()
    End Sub

    ' Page class
    Public Class cAgentsDictionary_edit
        Inherits AspNetMakerPage
        Implements IDisposable

        ' Page header and footer
        Public PageHeader As String = ""
        ''' <summary>
        ''' Text written by ShowPageFooter after the Page_DataRendered hook has had a chance to
        ''' change it.
        ''' </summary>
        Public PageFooter As String = ""

        ' Show Page Header
        Public Sub ShowPageHeader()
            ' The header goes into a local so the ByRef Page_DataRendering hook changes only what
            ' is written, not the field. Empty text writes nothing.
            Dim sHeader As String = PageHeader
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
        End Sub

        ' Show Page Footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
        End Sub

        ' Table objects
        Public Property AgentsDictionary() As cAgentsDictionary
            Get
                ' The table object lives on the parent page and is shared with it. The constructor
                ' creates it only when the parent holds none.
                Return ParentPage.AgentsDictionary
            End Get
            Set(ByVal Value As cAgentsDictionary)
                ParentPage.AgentsDictionary = Value
            End Set
        End Property

        ''' <summary>
        ''' The Users table object is held on the parent page in the same way, and is disposed in
        ''' Page_Terminate alongside AgentsDictionary.
        ''' </summary>
        Public Property Users() As cUsers
            Get
                Return ParentPage.Users
            End Get
            Set(ByVal Value As cUsers)
                ParentPage.Users = Value
            End Set
        End Property

        ' Page class constructor
        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "edit"
            m_PageObjName = "AgentsDictionary_edit"
            m_PageObjTypeName = "cAgentsDictionary_edit"
            ' Language, the table objects and the connection are created only when missing, so any
            ' instance already on the page is reused.
            If Language Is Nothing Then Language = New cLanguage(Me)
            If AgentsDictionary Is Nothing Then AgentsDictionary = New cAgentsDictionary(Me)
            If Users Is Nothing Then Users = New cUsers(Me)
            m_TableName = "AgentsDictionary"
            m_Table = AgentsDictionary
            ' m_Table and CurrentTable point at the AgentsDictionary object that the key filter,
            ' SQL and rendering below work on.
            CurrentTable = AgentsDictionary
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        ' Initialize page object when first instantiated
        Public Sub Page_Init()

            ' Security
            Security = New cAdvancedSecurity(Me)
            ' Auto-login is tried once. If the user is still not logged in, the URL is saved and
            ' the request goes to login.aspx.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' The user level for this table loads between its Loading and Loaded events, before
            ' CanEdit is tested.
            Security.TablePermission_Loading()
            Security.LoadCurrentUserLevel(TableName)
            Security.TablePermission_Loaded()
            ' Edit rights are required. Without them the URL is saved and the user is sent to the
            ' list page.
            If Not Security.CanEdit Then
                Security.SaveLastUrl()
                Page_Terminate("AgentsDictionarylist.aspx")
            End If
            Security.UserID_Loading() ' Load user id
            ' The user ID is loaded only when a session is logged in.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Create form object
            ObjForm = New cFormObj()
            ParentPage.Page_Loading() ' Page loading event, in Userfn*.vb

            ' Page Load
            Page_Load()
        End Sub

        ' Page terminate
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose passes an empty URL, so Page_Terminate runs its hooks and disposals without
            ' redirecting.
            Page_Terminate("")
        End Sub

        ''' <summary>
        ''' Hooks run first (page unload, parent unload, then the redirect hook, which may change
        ''' url ByRef). The connection and both table objects are disposed before any redirect.
        ''' </summary>
        Public Sub Page_Terminate(ByVal url As String)

            ' Page unload event
            Page_Unload()
            ParentPage.Page_Unloaded() ' Page unloaded event, in Userfn*.vb

            ' Page Redirecting event
            Page_Redirecting(url)

            ' Close connection
            Conn.Dispose()
            AgentsDictionary.Dispose()
            Users.Dispose()

            ' Go to url if specified
            If ew_NotEmpty(url) Then
                ' Buffered output is cleared so that only the redirect is sent. Response.Redirect
                ' with one argument ends the response.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        ' Page main
        Public Sub Page_Main()

            ' Load key from QueryString
            If ew_Get("DictionaryID") <> "" Then AgentsDictionary.DictionaryID.QueryStringValue = ew_Get("DictionaryID")
            ' The key is taken from the query string before the post is read. A posted a_edit
            ' supplies the action, and "U" leads to the update below.
            If ObjForm.GetValue("a_edit") <> "" Then
                AgentsDictionary.CurrentAction = ObjForm.GetValue("a_edit") ' Get form action
                LoadFormValues() ' Get form values
                If Not ValidateForm() Then
                    ' A failed check sets the action to "", which matches no Select case. The
                    ' database is not touched and only the restored values are rendered.
                    AgentsDictionary.CurrentAction = "" ' Form error, reset action
                    FailureMessage = gsFormError
                    AgentsDictionary.EventCancelled = True ' Event cancelled
                    RestoreFormValues()
                End If
            Else
                ' Without a post, action "I" loads the stored row for display.
                AgentsDictionary.CurrentAction = "I" ' Display record
            End If
            ' The key is checked after the action is chosen. An empty DictionaryID CurrentValue
            ' sends the request back to the list.
            If ew_Empty(AgentsDictionary.DictionaryID.CurrentValue) Then Page_Terminate("AgentsDictionarylist.aspx") ' Invalid key, return to list

            ' Perform action based on action code
            Select Case AgentsDictionary.CurrentAction
                Case "I" ' Get a record to display
                    ' Missing rows and query errors both return False from LoadRow and lead back
                    ' to the list with the NoRecord phrase.
                    If Not LoadRow() Then ' Load record based on key
                        FailureMessage = Language.Phrase("NoRecord") ' No record found
                        Page_Terminate("AgentsDictionarylist.aspx") ' No matching record, return to list
                    End If
                Case "U" ' Update
                    AgentsDictionary.SendEmail = True ' Send email on update
                    ' On success the page goes to ReturnUrl. On failure EditRow has set
                    ' FailureMessage, and the form is rebuilt from the posted values.
                    If EditRow() Then ' Update record based on key
                        SuccessMessage = Language.Phrase("UpdateSuccess")
                        Page_Terminate(AgentsDictionary.ReturnUrl) ' Return to caller
                    Else
                        AgentsDictionary.EventCancelled = True ' Event cancelled
                        RestoreFormValues() ' Restore form values
                    End If
            End Select

            ' Render the record
            AgentsDictionary.RowType = EW_ROWTYPE_EDIT ' Render as Edit
            ' Attributes are reset and the row is rendered on every path that does not redirect.
            AgentsDictionary.ResetAttrs()
            RenderRow()
        End Sub

        ' Load form values
        Public Sub LoadFormValues()
            ' Fields flagged FldIsDetailKey keep their value instead of the posted one. Unlike the
            ' add page, DictionaryID is also read from the post, as x_DictionaryID.
            If Not AgentsDictionary.AgentID.FldIsDetailKey Then AgentsDictionary.AgentID.FormValue = ObjForm.GetValue("x_AgentID")
            If Not AgentsDictionary.LanguageID.FldIsDetailKey Then AgentsDictionary.LanguageID.FormValue = ObjForm.GetValue("x_LanguageID")
            If Not AgentsDictionary.AgentName.FldIsDetailKey Then AgentsDictionary.AgentName.FormValue = ObjForm.GetValue("x_AgentName")
            If Not AgentsDictionary.DictionaryID.FldIsDetailKey Then AgentsDictionary.DictionaryID.FormValue = ObjForm.GetValue("x_DictionaryID")
        End Sub

        ' Restore form values
        Public Sub RestoreFormValues()
            ' The stored row is reloaded first, so each field's DbValue comes from the database.
            ' The posted strings then overwrite CurrentValue for the editable fields and the key.
            LoadRow()
            AgentsDictionary.AgentID.CurrentValue = AgentsDictionary.AgentID.FormValue
            AgentsDictionary.LanguageID.CurrentValue = AgentsDictionary.LanguageID.FormValue
            AgentsDictionary.AgentName.CurrentValue = AgentsDictionary.AgentName.FormValue
            AgentsDictionary.DictionaryID.CurrentValue = AgentsDictionary.DictionaryID.FormValue
        End Sub

        ' Load row based on key values
        Public Function LoadRow() As Boolean
            ' KeyFilter comes from the DictionaryID key. Row_Selecting receives it before it
            ' becomes CurrentFilter and shapes AgentsDictionary.SQL.
            Dim sFilter As String = AgentsDictionary.KeyFilter
            AgentsDictionary.Row_Selecting(sFilter) ' Call Row Selecting event
            AgentsDictionary.CurrentFilter = sFilter
            Try
                Dim rs As SqlDataReader = Conn.GetTempDataReader(AgentsDictionary.SQL)
                ' Only the first matching row is used. Exceptions are caught as "no row", and
                ' Finally always closes the temporary reader.
                If Not rs.Read() Then Return False
                LoadRowValues(rs) ' Load row values
                Return True
            Catch
                Return False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values from recordset
        Public Sub LoadRowValues(ByVal dr As SqlDataReader)
            ' Row_Selected sees the raw row before its columns are copied by name into each
            ' field's DbValue.
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            AgentsDictionary.Row_Selected(row)
            AgentsDictionary.DictionaryID.DbValue = row("DictionaryID")
            AgentsDictionary.AgentID.DbValue = row("AgentID")
            AgentsDictionary.LanguageID.DbValue = row("LanguageID")
            AgentsDictionary.AgentName.DbValue = row("AgentName")
        End Sub

        ' Render row values based on field settings
        Public Sub RenderRow()

            ' Call Row Rendering event
            AgentsDictionary.Row_Rendering()
            ' Only LanguageID and AgentName get edit values. AgentID is still read from the post
            ' and written by EditRow, but it gets no EditValue here.
            If AgentsDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit Row

                ' LanguageID
                AgentsDictionary.LanguageID.EditCustomAttributes = ""
                AgentsDictionary.LanguageID.EditValue = ew_HtmlEncode(AgentsDictionary.LanguageID.CurrentValue)

                ' AgentName
                AgentsDictionary.AgentName.EditCustomAttributes = ""
                AgentsDictionary.AgentName.EditValue = ew_HtmlEncode(AgentsDictionary.AgentName.CurrentValue)
                AgentsDictionary.SetupFieldTitles()
            End If

            ' Call Row Rendered event
            AgentsDictionary.Row_Rendered()
        End Sub

        ' Validate form
        Public Function ValidateForm() As Boolean

            ' Initialize form error message
            gsFormError = ""
            ' LanguageID must be present and pass ew_CheckInteger, and AgentName must be present.
            ' Each failure adds one message to gsFormError.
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

            ' Call Form_CustomValidate event
            Dim sFormCustomError As String = ""
            ' The custom hook runs only when no built-in message was added. Example: LanguageID
            ' "5" and AgentName "x" add no messages, so Form_CustomValidate alone decides, and any
            ' text it returns is appended.
            bValid = bValid AndAlso Form_CustomValidate(sFormCustomError)
            ew_AddMessage(gsFormError, sFormCustomError)
            Return bValid
        End Function

        ' Update record based on key values
        Public Function EditRow() As Boolean
            ' bUpdateRow stays False unless the update succeeds or there is nothing to write.
            Dim bUpdateRow As Boolean = False
            Dim rsnew As New OrderedDictionary
            Dim rsold As OrderedDictionary = Nothing

            ' Load old record
            AgentsDictionary.CurrentFilter = AgentsDictionary.KeyFilter
            ' The stored row is read again as rsold for the Row_Updating and Row_Updated events;
            ' the Using block releases the reader. No row returns False without setting a message.
            ' The SetDbValue calls below pass DBNull, 0 and "" as their third arguments, and each
            ' field's ReadOnly flag as the fourth.
            Try
                Using rs As SqlDataReader = Conn.GetDataReader(AgentsDictionary.SQL)
                    If Not rs.Read() Then Return False
                    rsold = Conn.GetRow(rs)
                End Using

                ' AgentID
                AgentsDictionary.AgentID.SetDbValue(rsnew, AgentsDictionary.AgentID.CurrentValue, DBNull.Value, AgentsDictionary.AgentID.ReadOnly)

                ' LanguageID
                AgentsDictionary.LanguageID.SetDbValue(rsnew, AgentsDictionary.LanguageID.CurrentValue, 0, AgentsDictionary.LanguageID.ReadOnly)

                ' AgentName
                AgentsDictionary.AgentName.SetDbValue(rsnew, AgentsDictionary.AgentName.CurrentValue, "", AgentsDictionary.AgentName.ReadOnly)
            Catch ex As Exception
                ' Errors while reading the old row or building rsnew become the failure message,
                ' and the update is not attempted.
                FailureMessage = ex.Message
                Return False
            End Try

            ' Call Row Updating event
            If AgentsDictionary.Row_Updating(rsold, rsnew) Then
                ' An empty rsnew counts as success without calling Update. Otherwise success needs
                ' at least one affected row; for example, 0 rows gives False, with no message set
                ' here.
                If rsnew.Count > 0 Then
                    Try
                        bUpdateRow = (AgentsDictionary.Update(rsnew) > 0) ' Update
                    Catch ex As Exception
                        ' An exception from Update is shown as the failure message, and the
                        ' function returns before Row_Updated.
                        FailureMessage = ex.Message
                        Return False
                    End Try
                Else
                    bUpdateRow = True ' No field to update
                End If
            ElseIf AgentsDictionary.CancelMessage <> "" Then
                ' A veto with a CancelMessage shows that message and clears it. A veto without one
                ' shows the UpdateCancelled phrase.
                FailureMessage = AgentsDictionary.CancelMessage
                AgentsDictionary.CancelMessage = ""
            Else
                FailureMessage = Language.Phrase("UpdateCancelled")
            End If

            ' Call Row Updated event
            If bUpdateRow Then AgentsDictionary.Row_Updated(rsold, rsnew)
            ' Row_Updated has already run when this is True. Page_Main then redirects, or on False
            ' restores the posted values.
            Return bUpdateRow
        End Function

        ' Page Load event
        Public Sub Page_Load()
        End Sub

        ' Page Unload event
        Public Sub Page_Unload()
        End Sub

        ' Page Redirecting event
        Public Sub Page_Redirecting(ByRef url As String)
        End Sub

        ' Page Data Rendering event
        Public Sub Page_DataRendering(ByRef header As String)
        End Sub

        ' Page Data Rendered event
        Public Sub Page_DataRendered(ByRef footer As String)
        End Sub

        ' Form Custom Validate event
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean

            ' Return error message in CustomError
            Return True
        End Function
    End Class
End Class
