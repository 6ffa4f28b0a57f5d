Imports System.Data.SqlClient

Partial Public Class ApplicationPhotoedit
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Page object for the current request, built in Page_Load and disposed in Page_Unload if it
    ''' exists.
    ''' </summary>
    Public ApplicationPhoto_edit As cApplicationPhoto_edit

    ' Page Load
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        ApplicationPhoto_edit = New cApplicationPhoto_edit(Me)
        CurrentPage = ApplicationPhoto_edit
        ApplicationPhoto_edit.Page_Init()
        ' Reached only when Page_Init did not redirect, because a one-argument redirect ends the
        ' response.
        Response.Buffer = True
        ew_Header(False)
        ApplicationPhoto_edit.Page_Main()
    End Sub

    ' Page Unload
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)
        ' Dispose calls Page_Terminate with an empty URL, so the connection is released without a
        ' redirect.
        If ApplicationPhoto_edit IsNot Nothing Then ApplicationPhoto_edit.Dispose()
    End Sub

    ' Page class
    Public Class cApplicationPhoto_edit
        Inherits AspNetMakerPage
        Implements IDisposable

        ''' <summary>
        ''' Header text. ShowPageHeader writes it directly, with no rendering hook in between.
        ''' </summary>
        Public PageHeader As String = ""
        Public PageFooter As String = ""

        Public Sub ShowPageHeader()
            ' Empty text writes nothing. Otherwise the text goes out inside a paragraph with class
            ' aspnetmaker.
            If ew_NotEmpty(PageHeader) Then ew_Write("<p class=""aspnetmaker"">" & PageHeader & "</p>")
        End Sub

        Public Sub ShowPageFooter()
            If ew_NotEmpty(PageFooter) Then ew_Write("<p class=""aspnetmaker"">" & PageFooter & "</p>")
        End Sub

        ' Table object
        Public Property ApplicationPhoto() As cApplicationPhoto
            Get
                ' The table object is stored on the parent page, so the page class and the outer
                ' page share it. The constructor creates it only if it is absent.
                Return ParentPage.ApplicationPhoto
            End Get
            Set(ByVal v As cApplicationPhoto)
                ParentPage.ApplicationPhoto = v
            End Set
        End Property

        ' Constructor
        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "edit"
            m_PageObjName = "ApplicationPhoto_edit"
            m_PageObjTypeName = "cApplicationPhoto_edit"
            ' Language, the table object and the connection are each created only when missing, so
            ' existing instances are reused.
            If Language Is Nothing Then Language = New cLanguage(Me)
            If ApplicationPhoto Is Nothing Then ApplicationPhoto = New cApplicationPhoto(Me)
            m_TableName = "ApplicationPhoto"
            m_Table = ApplicationPhoto
            ' m_Table and CurrentTable both refer to the ApplicationPhoto object used by every
            ' method below.
            CurrentTable = ApplicationPhoto
            If Conn Is Nothing Then Conn = New cConnection
        End Sub

        ' Page Init
        Public Sub Page_Init()
            Security = New cAdvancedSecurity(Me)
            ' Auto-login is tried once before the login check. A user who is still anonymous is
            ' sent to login.aspx with the URL saved.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' The user level for this table is loaded before CanEdit is read. Without edit rights
            ' the request goes to the list page.
            Security.LoadCurrentUserLevel(TableName)
            If Not Security.CanEdit Then
                Security.SaveLastUrl()
                Page_Terminate("ApplicationPhotolist.aspx")
            End If
            ' Reached only for a logged-in user, since the redirect above ends the response
            ' otherwise.
            Security.LoadUserID()
            ' ObjForm must exist before Page_Main and GetUploadFiles read posted values from it.
            ObjForm = New cFormObj
            ParentPage.Page_Loading()
        End Sub

        ' Page terminate
        Public Sub Dispose() Implements IDisposable.Dispose
            ' An empty URL means teardown only, with no redirect.
            Page_Terminate("")
        End Sub

        Public Sub Page_Terminate(ByVal url As String)
            ' Teardown here is only the parent unload hook and disposing the connection, followed
            ' by an optional cleared-output redirect.
            ParentPage.Page_Unloaded()
            Conn.Dispose()
            If ew_NotEmpty(url) Then
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        ' Page main
        Public Sub Page_Main()
            ' The PhotoID key comes from the query string before the post is examined.
            If ew_Get("PhotoID") <> "" Then ApplicationPhoto.PhotoID.QueryStringValue = ew_Get("PhotoID")
            If ObjForm.GetValue("a_edit") <> "" Then
                ApplicationPhoto.CurrentAction = ObjForm.GetValue("a_edit")
                LoadFormValues()
                If Not ValidateForm() Then
                    ' After failed validation the action is "", which matches no Select case, so
                    ' only the restored values are rendered.
                    ApplicationPhoto.CurrentAction = ""
                    FailureMessage = gsFormError
                    ApplicationPhoto.EventCancelled = True
                    RestoreFormValues()
                End If
            Else
                ' Without a posted a_edit, the stored record is loaded for display.
                ApplicationPhoto.CurrentAction = "I"
            End If
            ' An empty key sends the request back to the list before any database work.
            If ew_Empty(ApplicationPhoto.PhotoID.CurrentValue) Then Page_Terminate("ApplicationPhotolist.aspx")
            Select Case ApplicationPhoto.CurrentAction
                Case "I" ' Get the record
                    ' No row, or a query error, leads back to the list with the NoRecord phrase.
                    If Not LoadRow() Then
                        FailureMessage = Language.Phrase("NoRecord")
                        Page_Terminate("ApplicationPhotolist.aspx")
                    End If
                Case "U" ' Update
                    ApplicationPhoto.SendEmail = True
                    ' Success goes to ReturnUrl. Failure leaves FailureMessage set by EditRow and
                    ' re-renders the posted values.
                    If EditRow() Then
                        SuccessMessage = Language.Phrase("UpdateSuccess")
                        Page_Terminate(ApplicationPhoto.ReturnUrl)
                    Else
                        ApplicationPhoto.EventCancelled = True
                        RestoreFormValues()
                    End If
            End Select
            ApplicationPhoto.RowType = EW_ROWTYPE_EDIT
            ' Rendering runs on every path that does not redirect.
            RenderRow()
        End Sub

        ' Get upload files
        Public Sub GetUploadFiles()
            With ApplicationPhoto.Photo
                ' The upload helper is bound to the form object and its index before reading the
                ' posted file.
                .Upload.Index = ObjForm.Index
                .Upload.SetForm(ObjForm)
                ' A failed upload writes the upload message, tears the page down without a
                ' redirect, and ew_End stops the request.
                If Not .Upload.UploadFile() Then
                    ew_Write(.Upload.Message)
                    Page_Terminate("")
                    ew_End()
                End If
                ' Upload state is kept in session. EditRow clears it again on the paths that reach
                ' its end.
                .Upload.SaveToSession()
                .CurrentValue = .Upload.FileName
            End With
        End Sub

        ' Load form values
        Public Sub LoadFormValues()
            ' The upload is read first, so ValidateForm and EditRow see the file name and upload
            ' action.
            GetUploadFiles()
            ApplicationPhoto.ApplicationID.FormValue = ObjForm.GetValue("x_ApplicationID")
            ApplicationPhoto.Name_AR.FormValue = ObjForm.GetValue("x_Name_AR")
            ApplicationPhoto.Name_EN.FormValue = ObjForm.GetValue("x_Name_EN")
            ApplicationPhoto.Sort.FormValue = ObjForm.GetValue("x_Sort")
            ApplicationPhoto.Show.FormValue = ObjForm.GetValue("x_Show")
            ' PhotoID is overwritten only when a non-empty value is posted. Otherwise the
            ' query-string key stays in use.
            If ew_NotEmpty(ObjForm.GetValue("x_PhotoID")) Then ApplicationPhoto.PhotoID.FormValue = ObjForm.GetValue("x_PhotoID")
        End Sub

        ' Restore form values over the stored row
        Public Sub RestoreFormValues()
            ' The stored row is reloaded so fields not copied below keep their stored values. If
            ' it cannot be found, the request returns to the list.
            If Not LoadRow() Then
                FailureMessage = Language.Phrase("NoRecord")
                Page_Terminate("ApplicationPhotolist.aspx")
            End If
            ' Only the five editable fields get their posted strings back. Photo keeps the stored
            ' file name loaded by LoadRow.
            ApplicationPhoto.ApplicationID.CurrentValue = ApplicationPhoto.ApplicationID.FormValue
            ApplicationPhoto.Name_AR.CurrentValue = ApplicationPhoto.Name_AR.FormValue
            ApplicationPhoto.Name_EN.CurrentValue = ApplicationPhoto.Name_EN.FormValue
            ApplicationPhoto.Sort.CurrentValue = ApplicationPhoto.Sort.FormValue
            ApplicationPhoto.Show.CurrentValue = ApplicationPhoto.Show.FormValue
        End Sub

        ' Load row based on key
        Public Function LoadRow() As Boolean
            ' The filter is built from the PhotoID key and applied directly to
            ' ApplicationPhoto.SQL.
            ApplicationPhoto.CurrentFilter = ApplicationPhoto.KeyFilter
            Try
                Dim dr As SqlDataReader = Conn.GetTempDataReader(ApplicationPhoto.SQL)
                ' Only the first row is read. Exceptions count as "not found", and Finally closes
                ' the temporary reader in every case.
                If Not dr.Read() Then Return False
                LoadRowValues(dr)
                Return True
            Catch
                Return False
            Finally
                Conn.CloseTempDataReader()
            End Try
        End Function

        ' Load row values
        Public Sub LoadRowValues(ByVal dr As SqlDataReader)
            Dim row As OrderedDictionary = Conn.GetRow(dr)
            ' Each column is read by name into its field's DbValue.
            ApplicationPhoto.PhotoID.DbValue = row("PhotoID")
            ApplicationPhoto.ApplicationID.DbValue = row("ApplicationID")
            ApplicationPhoto.Name_AR.DbValue = row("Name_AR")
            ApplicationPhoto.Name_EN.DbValue = row("Name_EN")
            ' The stored file name goes into the upload helper's DbValue, not the field's own.
            ' RenderRow reads it from there.
            ApplicationPhoto.Photo.Upload.DbValue = row("Photo")
            ApplicationPhoto.Sort.DbValue = row("Sort")
            ApplicationPhoto.Show.DbValue = row("Show")
        End Sub

        ' Render edit row
        Public Sub RenderRow()
            ' ApplicationID
            With ApplicationPhoto.ApplicationID
                ' A non-empty SessionValue means ApplicationID is fixed, and only its name is
                ' shown. Otherwise a full dropdown list is built.
                If ew_NotEmpty(.SessionValue) Then
                    Conn.Params("@ApplicationID") = .CurrentValue
                    ' The name is looked up with a parameterized scalar query. If no row comes
                    ' back, the ID itself is shown.
                    Dim oName As Object = Conn.GetCommand("SELECT [ApplicationName] FROM [dbo].[Application] WHERE [ApplicationID] = @ApplicationID").ExecuteScalar()
                    .ViewValue = ew_HtmlEncode(If(oName, .CurrentValue))
                Else
                    Dim alwrk As ArrayList = Conn.GetRows("SELECT [ApplicationID], [ApplicationName] AS [DispFld], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld], '' AS [SelectFilterFld] FROM [dbo].[Application] ORDER BY [ApplicationName] Asc")
                    ' A placeholder entry is put first, keyed "0" and "1" like the value and
                    ' display columns of the rows below.
                    alwrk.Insert(0, New OrderedDictionary From {{"0", ""}, {"1", Language.Phrase("PleaseSelect")}})
                    .EditValue = alwrk
                End If
            End With

            ' Photo
            Dim sPhoto As String = Convert.ToString(ApplicationPhoto.Photo.Upload.DbValue)
            ' The stored file name becomes the edit value. A non-empty name also gets a link to
            ' the file in the upload folder that opens in a new window.
            ApplicationPhoto.Photo.EditValue = ew_HtmlEncode(sPhoto)
            If sPhoto <> "" Then
                ApplicationPhoto.Photo.HrefValue = ew_UploadPathEx(False, ApplicationPhoto.Photo.UploadPath) & sPhoto
                ApplicationPhoto.Photo.LinkAttrs("target") = "_blank"
            End If

            ' Sort
            ApplicationPhoto.Sort.EditValue = ew_HtmlEncode(ApplicationPhoto.Sort.CurrentValue)
        End Sub

        ' Validate form
        Public Function ValidateForm() As Boolean
            ' Only built-in checks run here; there is no custom validation hook.
            gsFormError = ""
            With ApplicationPhoto
                ' The uploaded file name must pass ew_CheckFileType.
                If Not ew_CheckFileType(.Photo.Upload.FileName) Then ew_AddMessage(gsFormError, Language.Phrase("WrongFileType"))
                If ew_Empty(.ApplicationID.FormValue) Then ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & .ApplicationID.FldCaption)
                If ew_Empty(.Name_AR.FormValue) Then ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & .Name_AR.FldCaption)
                ' Photo is required only when the upload action is "2" or "3" and no file value
                ' was uploaded.
                If (.Photo.Upload.Action = "2" OrElse .Photo.Upload.Action = "3") AndAlso IsDBNull(.Photo.Upload.Value) Then ew_AddMessage(gsFormError, Language.Phrase("EnterRequiredField") & " - " & .Photo.FldCaption)
                ' Sort must pass ew_CheckInteger.
                If Not ew_CheckInteger(.Sort.FormValue) Then ew_AddMessage(gsFormError, .Sort.FldErrMsg)
            End With
            Return ew_Empty(gsFormError)
        End Function

        ' Update record based on key
        Public Function EditRow() As Boolean
            Dim bUpdateRow As Boolean = False
            Dim rsold As OrderedDictionary = Nothing
            Dim rsnew As New OrderedDictionary
            ' The upload folder is read once and used for the new name, the saved file and the
            ' deleted old file.
            Dim sPath As String = ApplicationPhoto.Photo.UploadPath
            ApplicationPhoto.CurrentFilter = ApplicationPhoto.KeyFilter
            Try
                Using dr As SqlDataReader = Conn.GetDataReader(ApplicationPhoto.SQL)
                    ' No stored row returns False at once, before the upload session data is
                    ' removed.
                    If Not dr.Read() Then Return False
                    rsold = Conn.GetRow(dr)
                End Using
                With ApplicationPhoto
                    ' ApplicationID defaults to 0, Name_AR to "", and Name_EN and Sort to DBNull.
                    ' Each call passes its field's ReadOnly flag.
                    .ApplicationID.SetDbValue(rsnew, .ApplicationID.CurrentValue, 0, .ApplicationID.ReadOnly)
                    .Name_AR.SetDbValue(rsnew, .Name_AR.CurrentValue, "", .Name_AR.ReadOnly)
                    .Name_EN.SetDbValue(rsnew, .Name_EN.CurrentValue, DBNull.Value, .Name_EN.ReadOnly)
                    If .Photo.Upload.Action = "2" OrElse .Photo.Upload.Action = "3" Then ' Replace; "1" keeps the file
                        ' The stored name comes from ew_UploadFileNameEx, applied to the physical
                        ' upload folder and the uploaded file name.
                        rsnew("Photo") = ew_UploadFileNameEx(ew_UploadPathEx(True, sPath), .Photo.Upload.FileName)
                    End If
                    .Sort.SetDbValue(rsnew, .Sort.CurrentValue, DBNull.Value, .Sort.ReadOnly)
                    ' The check box maps "1" to 1 and anything else to 0. For example, an unticked
                    ' box that posts nothing stores 0.
                    .Show.SetDbValue(rsnew, If(ew_SameStr(.Show.CurrentValue, "1"), 1, 0), 0, .Show.ReadOnly)
                End With
            Catch ex As Exception
                FailureMessage = ex.Message
                Return False
            End Try
            ' Row_Updating receives the old and new rows and can veto the update.
            If ApplicationPhoto.Row_Updating(rsold, rsnew) Then
                Try
                    ' The file is written before the database update, under the same name placed
                    ' in rsnew.
                    If rsnew.Contains("Photo") Then ApplicationPhoto.Photo.Upload.SaveToFile(sPath, rsnew("Photo"), True)
                    ' An empty rsnew counts as success without calling Update. Otherwise at least
                    ' one affected row is needed.
                    bUpdateRow = rsnew.Count = 0 OrElse ApplicationPhoto.Update(rsnew) > 0
                    ' The old file is deleted only after a successful update that replaced the
                    ' photo, and only when the old name is non-empty and differs from the new one.
                    ' Example: "a.jpg" replaced by "b.jpg" removes "a.jpg".
                    If bUpdateRow AndAlso rsnew.Contains("Photo") AndAlso ew_NotEmpty(rsold("Photo")) AndAlso Not ew_SameText(rsold("Photo"), rsnew("Photo")) Then
                        ew_DeleteFile(ew_UploadPathEx(True, sPath) & Convert.ToString(rsold("Photo")))
                    End If
                Catch ex As Exception
                    ' An error here becomes the failure message. If it comes from the delete,
                    ' bUpdateRow is already True.
                    FailureMessage = ex.Message
                End Try
            Else
                ' A veto shows the table's CancelMessage if one is set, otherwise the
                ' UpdateCancelled phrase. The message is then cleared.
                FailureMessage = If(ApplicationPhoto.CancelMessage <> "", ApplicationPhoto.CancelMessage, Language.Phrase("UpdateCancelled"))
                ApplicationPhoto.CancelMessage = ""
            End If
            If bUpdateRow Then ApplicationPhoto.Row_Updated(rsold, rsnew)
            ' Upload session data is removed on every path that gets this far, whether or not the
            ' update succeeded.
            ApplicationPhoto.Photo.Upload.RemoveFromSession()
            Return bUpdateRow
        End Function
    End Class
End Class
