Imports System.IO

Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' HTML attributes
    '
    Public Class cAttributes
        Inherits Dictionary(Of String, String)

        ''' <summary>
        ''' Builds the text from every pair in enumeration order: a leading space, the raw key, then
        ''' the value passed through ew_HtmlEncode inside double quotes, so the result can follow a
        ''' tag name directly. Keys are not encoded, and an empty dictionary gives "".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sAtt As String = ""
            For Each kv As KeyValuePair(Of String, String) In Me
                sAtt &= " " & kv.Key & "=""" & ew_HtmlEncode(kv.Value) & """"
            Next
            Return sAtt
        End Function
    End Class

    '
    ' Table
    '
    Public Class cTable
        Public Page As AspNetMakerPage
        Public TableVar As String
        ''' <summary>
        ''' Filled only through NewField, in call order; ResetAttrs and SetupFieldTitles walk the
        ''' fields in that same order.
        ''' </summary>
        Public Fields As New List(Of cField)
        ''' <summary>
        ''' Left Nothing by this class; KeyFilter, ViewUrl and Update dereference it, so each
        ''' derived table must assign it in its constructor.
        ''' </summary>
        Public KeyField As cField
        Public UseTokenInUrl As Boolean = False
        Public CurrentAction As String
        ''' <summary>
        ''' Raw SQL text that SQL puts after WHERE; an empty string means no WHERE clause at all.
        ''' </summary>
        Public CurrentFilter As String = ""
        Public EventCancelled As Boolean
        Public SendEmail As Boolean
        Public CancelMessage As String = ""
        Public Export As String = ""
        Public RowType As Integer
        Public RowAttrs As New cAttributes

        Public Sub New(ByVal APage As AspNetMakerPage, ByVal name As String)
            Page = APage
            TableVar = name
        End Sub

        ''' <summary>
        ''' The field is bound to this table, gets a cUpload only when upload is True, and is
        ''' appended to Fields, so the order of NewField calls decides the order of Fields.
        ''' </summary>
        Protected Function NewField(ByVal name As String, Optional ByVal upload As Boolean = False) As cField
            Dim fld As New cField(Me, name)
            If upload Then fld.Upload = New cUpload(fld)
            Fields.Add(fld)
            Return fld
        End Function

        ''' <summary>
        ''' Read from the page on every access, so all tables of one page share a single connection
        ''' and the Params that KeyFilter, Insert and Update fill.
        ''' </summary>
        Public ReadOnly Property Conn() As cConnection
            Get
                Return Page.Conn
            End Get
        End Property

        Public ReadOnly Property TableCaption() As String
            Get
                Return Page.Language.TablePhrase(TableVar, "TblCaption")
            End Get
        End Property

        Public ReadOnly Property SqlFrom() As String
            Get
                ' TableVar goes inside brackets under the dbo schema, e.g. "Users" gives
                ' [dbo].[Users], so TableVar has to be the database table name.
                Return "[dbo].[" & TableVar & "]"
            End Get
        End Property

        Public ReadOnly Property SQL() As String
            Get
                If CurrentFilter = "" Then Return "SELECT * FROM " & SqlFrom
                ' For the filter [UserID] = @UserID on Users the result is SELECT * FROM
                ' [dbo].[Users] WHERE [UserID] = @UserID.
                Return "SELECT * FROM " & SqlFrom & " WHERE " & CurrentFilter
            End Get
        End Property

        ' Key filter, key value as parameter
        Public ReadOnly Property KeyFilter() As String
            Get
                ' Reading this property has a side effect: it binds KeyField.CurrentValue to the
                ' parameter named after the key. With key UserID and value 5 it sets @UserID to 5
                ' and returns [UserID] = @UserID, so the key value must be set before the property
                ' is read.
                Conn.Params("@" & KeyField.FldName) = KeyField.CurrentValue
                Return "[" & KeyField.FldName & "] = @" & KeyField.FldName
            End Get
        End Property

        ' Key in session
        Public Function GetKey(ByVal name As String) As Object
            ' The session key joins the project name, TableVar and name, so two tables using the
            ' same key name keep separate values; SetKey must build the identical string.
            Return ew_Session(EW_PROJECT_NAME & "_" & TableVar & "_Key_" & name)
        End Function

        Public Sub SetKey(ByVal name As String, ByVal value As Object)
            ew_Session(EW_PROJECT_NAME & "_" & TableVar & "_Key_" & name) = value
        End Sub

        ' Return URL kept in session, else list page
        Public ReadOnly Property ReturnUrl() As String
            Get
                ' Convert.ToString turns a missing session entry into "", which makes the getter
                ' fall back to the table's list page, e.g. Userslist.aspx.
                Dim sUrl As String = Convert.ToString(ew_Session(EW_PROJECT_NAME & "_" & TableVar & "_ReturnUrl"))
                If sUrl <> "" Then Return sUrl
                Return TableVar & "list.aspx"
            End Get
        End Property

        Public ReadOnly Property ViewUrl() As String
            Get
                ' Uses the key's current value as text, URL-encoded; key PhotoID 7 on
                ' ApplicationPhoto gives ApplicationPhotoview.aspx?PhotoID=7.
                Return TableVar & "view.aspx?" & KeyField.FldName & "=" & HttpUtility.UrlEncode(Convert.ToString(KeyField.CurrentValue))
            End Get
        End Property

        Public ReadOnly Property RowAttributes() As String
            Get
                Return RowAttrs.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Clears the row dictionary and the four per-field dictionaries, but the Edit, View and
        ''' Link custom attribute strings keep their text. Because titles are removed too, call this
        ''' before SetupFieldTitles.
        ''' </summary>
        Public Sub ResetAttrs()
            RowAttrs.Clear()
            For Each fld As cField In Fields
                fld.CellAttrs.Clear()
                fld.EditAttrs.Clear()
                fld.ViewAttrs.Clear()
                fld.LinkAttrs.Clear()
            Next
        End Sub

        ' Field titles as tooltips
        Public Sub SetupFieldTitles()
            For Each fld As cField In Fields
                Dim sTitle As String = Page.Language.FieldPhrase(TableVar, fld.FldName, "FldTitle")
                ' A title is written only when the phrase is not empty, so a field without a
                ' FldTitle phrase keeps any title it already had.
                If ew_NotEmpty(sTitle) Then fld.EditAttrs("title") = sTitle
            Next
        End Sub

        ' Insert, values as parameters; keeps the new id
        Public Sub Insert(ByVal rs As OrderedDictionary)
            ' Column names and parameter names are built in the same pass over rs, so they stay
            ' paired in the dictionary's order; Substring(2) cuts the leading ", " of each list.
            ' An empty rs leaves both strings empty, and Substring(2) then throws
            ' ArgumentOutOfRangeException.
            Dim sNames As String = "", sValues As String = ""
            For Each sName As String In rs.Keys
                sNames &= ", [" & sName & "]"
                sValues &= ", @" & sName
                Conn.Params("@" & sName) = rs(sName)
            Next
            ' Because the batch ends with SELECT SCOPE_IDENTITY(), ExecuteScalar returns the
            ' identity made by this insert. For rs {Name_EN: "a", Sort: 1} on ApplicationPhoto the
            ' text is INSERT INTO [dbo].[ApplicationPhoto] ([Name_EN], [Sort]) VALUES (@Name_EN,
            ' @Sort); SELECT SCOPE_IDENTITY().
            Conn.LastInsertId = Conn.GetCommand("INSERT INTO " & SqlFrom & " (" & sNames.Substring(2) & ") VALUES (" & sValues.Substring(2) & "); SELECT SCOPE_IDENTITY()").ExecuteScalar()
        End Sub

        ' Update the row of the key, values as parameters; returns the rows changed
        Public Function Update(ByVal rs As OrderedDictionary) As Integer
            Dim sSet As String = ""
            For Each sName As String In rs.Keys
                ' Each column becomes [name] = @name with its value bound; an empty rs makes
                ' Substring(2) throw, just as in Insert.
                sSet &= ", [" & sName & "] = @" & sName
                Conn.Params("@" & sName) = rs(sName)
            Next
            ' KeyFilter is evaluated here, after the loop, so the key parameter is bound last from
            ' KeyField.CurrentValue and the WHERE limits the update to rows with that key value.
            Return Conn.Execute("UPDATE " & SqlFrom & " SET " & sSet.Substring(2) & " WHERE " & KeyFilter)
        End Function

        Public Sub Dispose()
        End Sub

        ' Row Selecting event
        Public Sub Row_Selecting(ByRef filter As String)
        End Sub

        ' Row Selected event
        Public Sub Row_Selected(ByRef rs As OrderedDictionary)
        End Sub

        ' Row Inserting event
        Public Function Row_Inserting(ByVal rsold As OrderedDictionary, ByRef rsnew As OrderedDictionary) As Boolean
            ' The event hooks in this class have empty bodies, and Row_Inserting and Row_Updating
            ' return True, so as written they alter no data and cancel nothing.
            Return True
        End Function

        ' Row Inserted event
        Public Sub Row_Inserted(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary)
        End Sub

        ' Row Updating event
        Public Function Row_Updating(ByVal rsold As OrderedDictionary, ByRef rsnew As OrderedDictionary) As Boolean
            Return True
        End Function

        ' Row Updated event
        Public Sub Row_Updated(ByVal rsold As OrderedDictionary, ByVal rsnew As OrderedDictionary)
        End Sub

        ' Row Rendering event
        Public Sub Row_Rendering()
        End Sub

        ' Row Rendered event
        Public Sub Row_Rendered()
        End Sub
    End Class

    '
    ' Field
    '
    Public Class cField
        Public Table As cTable
        Public FldName As String
        Public FldErrMsg As String = ""
        Public FldIsDetailKey As Boolean = False
        Public Visible As Boolean = True
        Public [ReadOnly] As Boolean = False
        Public SessionValue As String = ""
        ''' <summary>
        ''' Written by each of the FormValue, QueryStringValue and DbValue setters, so it holds
        ''' whichever of them was assigned last.
        ''' </summary>
        Public CurrentValue As Object
        Public OldValue As Object
        Public ViewValue As Object
        Public EditValue As Object
        ''' <summary>
        ''' While this is empty, LinkAttributes returns nothing at all.
        ''' </summary>
        Public HrefValue As Object = ""
        Public TooltipValue As String = ""
        Public ViewCustomAttributes As String = ""
        Public EditCustomAttributes As String = ""
        Public LinkCustomAttributes As String = ""
        Public CustomMsg As String = ""
        Public CellAttrs As New cAttributes
        Public EditAttrs As New cAttributes
        Public ViewAttrs As New cAttributes
        Public LinkAttrs As New cAttributes
        Public Upload As cUpload
        Public UploadPath As String = EW_UPLOAD_DEST_PATH
        Private m_FormValue As Object
        Private m_QueryStringValue As Object
        Private m_DbValue As Object

        Public Sub New(ByVal tbl As cTable, ByVal name As String)
            Table = tbl
            FldName = name
        End Sub

        Public ReadOnly Property FldCaption() As String
            Get
                ' Falls back to the raw field name when ew_Empty judges the phrase empty, so a
                ' field without a FldCaption phrase is shown as, e.g., Sort.
                Dim sCaption As String = Table.Page.Language.FieldPhrase(Table.TableVar, FldName, "FldCaption")
                If ew_Empty(sCaption) Then Return FldName
                Return sCaption
            End Get
        End Property

        ' Setting a value also sets CurrentValue
        Public Property FormValue() As Object
            Get
                Return m_FormValue
            End Get
            Set(ByVal v As Object)
                m_FormValue = v
                ' CurrentValue is replaced on every set, so a later QueryStringValue or DbValue
                ' assignment overrides the form value.
                CurrentValue = v
            End Set
        End Property

        Public Property QueryStringValue() As Object
            Get
                Return m_QueryStringValue
            End Get
            Set(ByVal v As Object)
                m_QueryStringValue = v
                CurrentValue = v
            End Set
        End Property

        Public Property DbValue() As Object
            Get
                Return m_DbValue
            End Get
            Set(ByVal v As Object)
                m_DbValue = v
                CurrentValue = v
            End Set
        End Property

        ' Set new value in recordset, default when empty
        Public Sub SetDbValue(ByRef rs As OrderedDictionary, ByVal value As Object, ByVal [default] As Object, ByVal skip As Boolean)
            ' With skip set, neither the field nor rs changes. Otherwise an empty value is swapped
            ' for the default, e.g. "" with default DBNull.Value stores DBNull, and the DbValue
            ' setter also makes it the CurrentValue.
            If skip Then Return
            If ew_Empty(value) Then value = [default]
            DbValue = value
            ' The OrderedDictionary indexer adds the key when it is missing, so the first
            ' SetDbValue call for each field fixes that column's position in the Insert or Update
            ' text.
            rs(FldName) = value
        End Sub

        Public ReadOnly Property CellAttributes() As String
            Get
                Return CellAttrs.ToString()
            End Get
        End Property

        Public ReadOnly Property EditAttributes() As String
            Get
                ' The custom string is appended raw, without encoding, after one separating space,
                ' and only when it is not empty.
                Return EditAttrs.ToString() & If(EditCustomAttributes <> "", " " & EditCustomAttributes, "")
            End Get
        End Property

        Public ReadOnly Property ViewAttributes() As String
            Get
                Return ViewAttrs.ToString() & If(ViewCustomAttributes <> "", " " & ViewCustomAttributes, "")
            End Get
        End Property

        Public ReadOnly Property LinkAttributes() As String
            Get
                ' When there is no href, nothing is emitted, not even LinkAttrs. Otherwise the
                ' encoded href comes first, then the dictionary, then the custom string.
                If ew_Empty(HrefValue) Then Return ""
                Return " href=""" & ew_HtmlEncode(HrefValue) & """" & LinkAttrs.ToString() & If(LinkCustomAttributes <> "", " " & LinkCustomAttributes, "")
            End Get
        End Property
    End Class

    '
    ' Upload of a file field
    '
    Public Class cUpload
        Public Fld As cField
        Public Index As Integer
        Public Action As String = ""
        ''' <summary>
        ''' DBNull.Value means no file was posted; SaveToFile writes nothing in that case.
        ''' </summary>
        Public Value As Object = DBNull.Value
        Public FileName As String = ""
        Public FileSize As Integer
        ''' <summary>
        ''' UploadFile never sets this; it passes through the session only via SaveToSession and
        ''' RestoreDbFromSession.
        ''' </summary>
        Public DbValue As Object = DBNull.Value
        Public Message As String = ""
        ''' <summary>
        ''' Must be set with SetForm before UploadFile. Otherwise the NullReferenceException is
        ''' caught there, and UploadFile returns False with the exception text in Message.
        ''' </summary>
        Private ObjForm As cFormObj

        Public Sub New(ByVal fld As cField)
            Me.Fld = fld
        End Sub

        Private ReadOnly Property SessionKey() As String
            Get
                ' There is one key per table and field, e.g. EW_PROJECT_NAME &
                ' "_ApplicationPhoto_Photo_Upload", so uploads of different fields do not
                ' overwrite each other.
                Return EW_PROJECT_NAME & "_" & Fld.Table.TableVar & "_" & Fld.FldName & "_Upload"
            End Get
        End Property

        Public Sub SetForm(ByVal form As cFormObj)
            ObjForm = form
        End Sub

        ' Read the action (1 keep, 2 remove, 3 replace) and the posted file
        Public Function UploadFile() As Boolean
            Try
                ' The action comes from form field a_<name> and the file from posted file
                ' x_<name>. The action is kept as text and is not checked against any set of codes
                ' here.
                Action = Convert.ToString(ObjForm.GetValue("a_" & Fld.FldName))
                Dim file As HttpPostedFile = HttpContext.Current.Request.Files("x_" & Fld.FldName)
                ' These are reset before the request is read, so a post with no file, or an empty
                ' one, leaves no value from an earlier call.
                Value = DBNull.Value
                FileName = ""
                FileSize = 0
                If file IsNot Nothing AndAlso file.ContentLength > 0 Then
                    Dim bytes(file.ContentLength - 1) As Byte
                    file.InputStream.Read(bytes, 0, bytes.Length)
                    Value = bytes
                    ' Path.GetFileName keeps only the last part of the client's file name,
                    ' dropping any directory part.
                    FileName = Path.GetFileName(file.FileName)
                    FileSize = file.ContentLength
                End If
                Return True
            Catch ex As Exception
                Message = ex.Message
                Return False
            End Try
        End Function

        ' Keep upload in session
        Public Sub SaveToSession()
            ' Values are stored by position: 0 Action, 1 Value, 2 FileName, 3 FileSize, 4 DbValue.
            ' Both restore methods read these same positions, so the order must not change.
            ew_Session(SessionKey) = New Object() {Action, Value, FileName, FileSize, DbValue}
        End Sub

        Public Sub RestoreFromSession()
            Dim ar() As Object = CType(ew_Session(SessionKey), Object())
            ' When nothing is stored the fields keep their values, whereas RestoreDbFromSession
            ' resets DbValue to DBNull in that case.
            If ar Is Nothing Then Return
            ' Only the first four entries are restored here; DbValue at position 4 is left to
            ' RestoreDbFromSession.
            Action = CStr(ar(0))
            Value = ar(1)
            FileName = CStr(ar(2))
            FileSize = CInt(ar(3))
        End Sub

        Public Sub RestoreDbFromSession()
            Dim ar() As Object = CType(ew_Session(SessionKey), Object())
            DbValue = If(ar Is Nothing, DBNull.Value, ar(4))
        End Sub

        Public Sub RemoveFromSession()
            HttpContext.Current.Session.Remove(SessionKey)
        End Sub

        Public Sub SaveToFile(ByVal path As String, ByVal newFileName As Object, ByVal overwrite As Boolean)
            If IsDBNull(Value) Then Return
            Dim sFolder As String = ew_UploadPathEx(True, path)
            ' CreateDirectory does nothing when the folder exists. The path is the folder and the
            ' name joined as plain text, so the folder from ew_UploadPathEx must end with a
            ' separator.
            Directory.CreateDirectory(sFolder)
            Dim sFile As String = Convert.ToString(newFileName)
            ' Without overwrite, the name is first passed through ew_UploadFileNameEx for that
            ' folder. With overwrite, WriteAllBytes replaces any file of the same name.
            If Not overwrite Then sFile = ew_UploadFileNameEx(sFolder, sFile)
            File.WriteAllBytes(sFolder & sFile, CType(Value, Byte()))
        End Sub
    End Class
End Class
