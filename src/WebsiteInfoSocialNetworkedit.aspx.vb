Imports System.Data.SqlClient

Partial Public Class WebsiteInfoSocialNetworkedit
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Page object for this request, created anew in Page_Load; Page_Unload disposes it, which also
    ''' closes its database connection.
    ''' </summary>
    Public WebsiteInfoSocialNetwork_edit As cWebsiteInfoSocialNetwork_edit

    ' Page Load
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The steps run in this order: the constructor wires the table, language and connection,
        ' CurrentPage publishes the object for the request, Page_Init checks login and edit rights
        ' and may redirect away, and only then does Page_Main read or update the row.
        WebsiteInfoSocialNetwork_edit = New cWebsiteInfoSocialNetwork_edit(Me)
        CurrentPage = WebsiteInfoSocialNetwork_edit
        WebsiteInfoSocialNetwork_edit.Page_Init()
        Response.Buffer = True
        ew_Header(False)
        WebsiteInfoSocialNetwork_edit.Page_Main()
    End Sub

    ' Page Unload
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' The field is still Nothing if construction failed before it was assigned, so the check
        ' avoids a null reference during unload.
        If WebsiteInfoSocialNetwork_edit IsNot Nothing Then WebsiteInfoSocialNetwork_edit.Dispose()
    End Sub

    ' Page class
    Public Class cWebsiteInfoSocialNetwork_edit
        Inherits AspNetMakerPage
        Implements IDisposable

        ''' <summary>
        ''' Header and footer text are written inside a paragraph as given, with no HTML encoding,
        ''' and nothing is written while they are empty.
        ''' </summary>
        Public PageHeader As String = ""
        Public PageFooter As String = ""

        Public Sub ShowPageHeader()
            If ew_NotEmpty(PageHeader) Then ew_Write("<p class=""aspnetmaker"">" & PageHeader & "</p>")
        End Sub

        Public Sub ShowPageFooter()
            If ew_NotEmpty(PageFooter) Then ew_Write("<p class=""aspnetmaker"">" & PageFooter & "</p>")
        End Sub

        ' Table object
        Public Property WebsiteInfoSocialNetwork() As cWebsiteInfoSocialNetwork
            Get
                ' The table object lives on the parent page rather than here, so the markup and
                ' this page object read and change the same instance.
                Return ParentPage.WebsiteInfoSocialNetwork
            End Get
            Set(ByVal v As cWebsiteInfoSocialNetwork)
                ParentPage.WebsiteInfoSocialNetwork = v
            End Set
        End Property

        ' Constructor
        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "edit"
            m_PageObjName = "WebsiteInfoSocialNetwork_edit"
            m_PageObjTypeName = "cWebsiteInfoSocialNetwork_edit"
            ' Language and the table object are created only when the parent page does not already
            ' hold them, so page objects of one request share them.
            If Language Is Nothing Then Language = New cLanguage(Me)
            If WebsiteInfoSocialNetwork Is Nothing Then WebsiteInfoSocialNetwork = New cWebsiteInfoSocialNetwork(Me)
            m_TableName = "WebsiteInfoSocialNetwork"
            m_Table = WebsiteInfoSocialNetwork
            CurrentTable = WebsiteInfoSocialNetwork
            ' A new cConnection opens its connection at once, so this page object holds an open
            ' connection from construction until Page_Terminate disposes it.
            If Conn Is Nothing Then Conn = New cConnection
        End Sub

        ' Page Init
        Public Sub Page_Init()
            ' A fresh security object is built per request, and the remember-me cookie is tried
            ' only when the session is not logged in yet. Response.Redirect inside Page_Terminate
            ' ends the response, so a failed check stops the request here and the later steps
            ' never run.
            Security = New cAdvancedSecurity(Me)
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' Rights are looked up by this table's name; edit needs bit 4 (EW_ALLOW_EDIT) in the
            ' loaded level, e.g. a level of 5 passes while 1 does not.
            Security.LoadCurrentUserLevel(TableName)
            If Not Security.CanEdit Then
                Security.SaveLastUrl()
                Page_Terminate("WebsiteInfoSocialNetworklist.aspx")
            End If
            Security.LoadUserID()
            ObjForm = New cFormObj
            ' The parent page's Page_Loading hook runs only after the security checks have passed.
            ParentPage.Page_Loading()
        End Sub

        ' Page terminate
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposal reuses Page_Terminate with an empty URL, so the hook and connection cleanup
            ' run without a redirect.
            Page_Terminate("")
        End Sub

        Public Sub Page_Terminate(ByVal url As String)
            ' The hook and connection cleanup come before the redirect because Redirect ends the
            ' response; the buffered output is cleared so only the redirect goes out.
            ParentPage.Page_Unloaded()
            Conn.Dispose()
            If ew_NotEmpty(url) Then
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        ' Page main
        Public Sub Page_Main()
            ' The record key comes from the query string; a posted x_ID, when present, replaces it
            ' in LoadFormValues.
            If ew_Get("ID") <> "" Then WebsiteInfoSocialNetwork.ID.QueryStringValue = ew_Get("ID")
            ' A posted a_edit marks a form submission and its value becomes the action; a failed
            ' validation blanks the action so neither branch below runs, and the submitted values
            ' are shown again with the error.
            If ObjForm.GetValue("a_edit") <> "" Then
                WebsiteInfoSocialNetwork.CurrentAction = ObjForm.GetValue("a_edit")
                LoadFormValues()
                If Not ValidateForm() Then
                    WebsiteInfoSocialNetwork.CurrentAction = ""
                    FailureMessage = gsFormError
                    WebsiteInfoSocialNetwork.EventCancelled = True
                    RestoreFormValues()
                End If
            Else
                ' A request without a submission is treated as the initial display, action I.
                WebsiteInfoSocialNetwork.CurrentAction = "I"
            End If
            ' Without a key there is nothing to edit, so the request goes back to the list.
            If ew_Empty(WebsiteInfoSocialNetwork.ID.CurrentValue) Then Page_Terminate("WebsiteInfoSocialNetworklist.aspx")
            Select Case WebsiteInfoSocialNetwork.CurrentAction
                Case "I" ' Get the record
                    If Not LoadRow() Then
                        FailureMessage = Language.Phrase("NoRecord")
                        Page_Terminate("WebsiteInfoSocialNetworklist.aspx")
                    End If
                Case "U" ' Update
                    WebsiteInfoSocialNetwork.SendEmail = True
                    ' On success the message is queued in session and the user is sent to the
                    ' table's return URL; on failure the stored row is reloaded with the submitted
                    ' values laid over it so the form keeps the user's input.
                    If EditRow() Then
                        SuccessMessage = Language.Phrase("UpdateSuccess")
                        Page_Terminate(WebsiteInfoSocialNetwork.ReturnUrl)
                    Else
                        WebsiteInfoSocialNetwork.EventCancelled = True
                        RestoreFormValues()
                    End If
            End Select
            ' Every path that is not redirected ends here with the edit row type, so RenderRow
            ' builds the edit controls from whatever values the steps above left current.
            WebsiteInfoSocialNetwork.RowType = EW_ROWTYPE_EDIT
            RenderRow()
        End Sub

        ' Load form values
        Public Sub LoadFormValues()
            ' Raw posted strings are copied into each field's form value; nothing is converted or
            ' checked until ValidateForm.
            WebsiteInfoSocialNetwork.SocialNetworkID.FormValue = ObjForm.GetValue("x_SocialNetworkID")
            WebsiteInfoSocialNetwork.Link.FormValue = ObjForm.GetValue("x_Link")
            WebsiteInfoSocialNetwork.Sort.FormValue = ObjForm.GetValue("x_Sort")
            WebsiteInfoSocialNetwork.Show.FormValue = ObjForm.GetValue("x_Show")
            ' ID is taken from the form only when posted non-empty, so a submission without x_ID
            ' keeps the key from the query string.
            If ew_NotEmpty(ObjForm.GetValue("x_ID")) Then WebsiteInfoSocialNetwork.ID.FormValue = ObjForm.GetValue("x_ID")
        End Sub

        ' Restore form values over the stored row
        Public Sub RestoreFormValues()
            ' The row is read first so fields not on the form, such as ID, keep their stored
            ' values; a missing record sends the user back to the list.
            If Not LoadRow() Then
                FailureMessage = Language.Phrase("NoRecord")
                Page_Terminate("WebsiteInfoSocialNetworklist.aspx")
            End If
            ' The four edited fields then take the posted values, so after a failed validation or
            ' update the form redisplays what the user typed rather than the stored data.
            WebsiteInfoSocialNetwork.SocialNetworkID.CurrentValue = WebsiteInfoSocialNetwork.SocialNetworkID.FormValue
            WebsiteInfoSocialNetwork.Link.CurrentValue = WebsiteInfoSocialNetwork.Link.FormValue
            WebsiteInfoSocialNetwork.Sort.CurrentValue = WebsiteInfoSocialNetwork.Sort.FormValue
            WebsiteInfoSocialNetwork.Show.CurrentValue = WebsiteInfoSocialNetwork.Show.FormValue
        End Sub

        ' Load row based on key
        Public Function LoadRow() As Boolean
            ' KeyFilter becomes the current filter, so the table's SQL selects only the row with
            ' the current key.
            WebsiteInfoSocialNetwork.CurrentFilter = WebsiteInfoSocialNetwork.KeyFilter
            Try
                ' The temp reader runs on its own connection; the Finally block closes it and that
                ' connection on every path, including the early Return False.
                Dim dr As SqlDataReader = Conn.GetTempDataReader(WebsiteInfoSocialNetwork.SQL)
                ' No matching row and any exception both give False, which callers treat as a
                ' missing record.
                If Not dr.Read() Then Return False
                Dim row As OrderedDictionary = Conn.GetRow(dr)
                WebsiteInfoSocialNetwork.ID.DbValue = row("ID")
                WebsiteInfoSocialNetwork.SocialNetworkID.DbValue = row("SocialNetworkID")
                WebsiteInfoSocialNetwork.Link.DbValue = row("Link")
                WebsiteInfoSocialNetwork.Sort.DbValue = row("Sort")
                WebsiteInfoSocialNetwork.Show.DbValue = row("Show")
                Return True
            Catch
                Return False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Render edit row
        Public Sub RenderRow()
            ' SocialNetworkID
            Dim alwrk As ArrayList = Conn.GetRows("SELECT [SocialNetworkID], [SocialNetworkName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[SocialNetwork] ORDER BY [SocialNetworkName] Asc")
            ' Display texts are encoded here because the markup writes them as they are.
            For Each odwrk As OrderedDictionary In alwrk
                odwrk("DispFld") = ew_HtmlEncode(odwrk("DispFld")) ' The markup writes it as it is
            Next
            ' A blank first choice goes in at index 0, with an empty value in the first position
            ' and the PleaseSelect phrase in the second, the same order as the columns of the
            ' lookup rows.
            alwrk.Insert(0, New OrderedDictionary From {{"0", ""}, {"1", Language.Phrase("PleaseSelect")}})
            WebsiteInfoSocialNetwork.SocialNetworkID.EditValue = alwrk

            ' Link, Sort
            WebsiteInfoSocialNetwork.Link.EditValue = ew_HtmlEncode(WebsiteInfoSocialNetwork.Link.CurrentValue)
            WebsiteInfoSocialNetwork.Sort.EditValue = ew_HtmlEncode(WebsiteInfoSocialNetwork.Sort.CurrentValue)
        End Sub

        ' Validate form
        Public Function ValidateForm() As Boolean
            ' Errors are gathered in gsFormError, joined with <br />, and the form is valid only
            ' when none were added.
            gsFormError = ""
            With WebsiteInfoSocialNetwork
                If ew_Empty(.SocialNetworkID.FormValue) Then ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & .SocialNetworkID.FldCaption)
                If ew_Empty(.Link.FormValue) Then ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & .Link.FldCaption)
                ' Sort may be empty, since ew_CheckInteger accepts empty input; otherwise it must
                ' be an optional sign and digits, e.g. +12 passes and 1.5 fails.
                If Not ew_CheckInteger(.Sort.FormValue) Then ew_AddMessage(gsFormError, .Sort.FldErrMsg)
            End With
            Return ew_Empty(gsFormError)
        End Function

        ' Update record based on key
        Public Function EditRow() As Boolean
            Dim bUpdateRow As Boolean = False
            Dim rsold As OrderedDictionary = Nothing
            Dim rsnew As New OrderedDictionary
            WebsiteInfoSocialNetwork.CurrentFilter = WebsiteInfoSocialNetwork.KeyFilter
            Try
                ' The current row is read first as rsold on the main connection; the Using block
                ' closes the reader before the update so the connection is free for it, and a row
                ' that no longer exists gives False.
                Using dr As SqlDataReader = Conn.GetDataReader(WebsiteInfoSocialNetwork.SQL)
                    If Not dr.Read() Then Return False
                    rsold = Conn.GetRow(dr)
                End Using
                With WebsiteInfoSocialNetwork
                    .SocialNetworkID.SetDbValue(rsnew, .SocialNetworkID.CurrentValue, 0, .SocialNetworkID.ReadOnly)
                    .Link.SetDbValue(rsnew, .Link.CurrentValue, "", .Link.ReadOnly)
                    .Sort.SetDbValue(rsnew, .Sort.CurrentValue, DBNull.Value, .Sort.ReadOnly)
                    ' Show is stored as 1 only when its current value trims to exactly 1; anything
                    ' else, e.g. on or empty, stores 0.
                    .Show.SetDbValue(rsnew, If(ew_SameStr(.Show.CurrentValue, "1"), 1, 0), 0, .Show.ReadOnly)
                End With
            Catch ex As Exception
                ' Errors while reading the old row or building rsnew become the failure message
                ' and end the edit before Row_Updating is called.
                FailureMessage = ex.Message
                Return False
            End Try
            ' Row_Updating can veto the update; its CancelMessage is shown when set, then cleared
            ' so it does not carry into a later request.
            If WebsiteInfoSocialNetwork.Row_Updating(rsold, rsnew) Then
                Try
                    ' An empty rsnew counts as success without touching the database; otherwise
                    ' the update must affect at least one row.
                    bUpdateRow = rsnew.Count = 0 OrElse WebsiteInfoSocialNetwork.Update(rsnew) > 0
                Catch ex As Exception
                    FailureMessage = ex.Message
                End Try
            Else
                FailureMessage = If(WebsiteInfoSocialNetwork.CancelMessage <> "", WebsiteInfoSocialNetwork.CancelMessage, Language.Phrase("UpdateCancelled"))
                WebsiteInfoSocialNetwork.CancelMessage = ""
            End If
            ' Row_Updated runs only after a successful update.
            If bUpdateRow Then WebsiteInfoSocialNetwork.Row_Updated(rsold, rsnew)
            Return bUpdateRow
        End Function
    End Class
End Class
