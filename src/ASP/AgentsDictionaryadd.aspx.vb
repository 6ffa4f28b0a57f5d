' Serves an add-record form for the AgentsDictionary table inside the masterpage.master layout.
' The constructor sets the page path and, for the first instance only, reads the shared string
' resource and the file-dependency list into static fields. FrameworkInitialize then hands that
' resource to the page, builds the control tree and registers the dependencies. The tree holds one
' content template whose render delegate, __RenderContent, writes all of the form's markup:
' client-side validation script, the heading and back link, one table row per visible field, and
' the submit button.
Imports System.Runtime.CompilerServices
Imports System.Web
Imports System.Web.UI

Namespace ASP
    <CompilerGlobalScope()>
    Public Class AgentsDictionaryadd
        Inherits Global.AgentsDictionaryadd

        ''' <summary>
        ''' Static flag, so the one-time setup in the constructor runs only for the first instance,
        ''' and later instances reuse the two fields below.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the string resource read once in the constructor; FrameworkInitialize points each
        ''' instance at it, so every WriteUTF8ResourceString call reads from this shared data.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the six dependency paths, added to every instance in
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/admin/AgentsDictionaryadd.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' An upper bound of 5 gives six slots, indexes 0 through 5, one for each path
                ' assigned below.
                Dim dependencies(5) As String
                dependencies(0) = "~/admin/AgentsDictionaryadd.aspx"
                dependencies(1) = "~/admin/ewmenu.ascx"
                dependencies(2) = "~/admin/ewmenu.ascx.vb"
                dependencies(3) = "~/admin/masterpage.master"
                dependencies(4) = "~/admin/masterpage.master.vb"
                dependencies(5) = "~/admin/AgentsDictionaryadd.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs on every construction, not only the first; ScriptTimeout is measured in
            ' seconds.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent(ctrl As Control)
            ' The content is drawn by __RenderContent when the page renders, not built as child
            ' controls, so every piece of markup in the placeholder comes from that method's
            ' writes.
            ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent))
        End Sub

        Private Sub __RenderContent(writer As HtmlTextWriter, parameterContainer As Control)
            Me.WriteUTF8ResourceString(writer, 3384, 856, True)
            writer.Write(ew_JsEncode2(AgentsDictionary.LanguageID.FldCaption))
            ' The generated script accepts any LanguageID value when the element is hidden, and
            ' otherwise requires an integer; the field's error message is passed through
            ' ew_JsEncode2 so it can sit inside the quoted script string.
            writer.Write(""");" & vbCrLf & vbTab & vbTab & "elm = fobj.elements[""x"" + infix + ""_LanguageID""];" & vbCrLf & vbTab & vbTab & "if (elm && elm.type != ""hidden"" && !ew_CheckInteger(elm.value)) // skip hidden field" & vbCrLf & vbTab & vbTab & vbTab & "return ew_OnError(this, elm, """)
            writer.Write(ew_JsEncode2(AgentsDictionary.LanguageID.FldErrMsg))
            ' AgentName must have a value; the error text is the EnterRequiredField phrase joined
            ' to the field caption written next.
            writer.Write(""");" & vbCrLf & vbTab & vbTab & "elm = fobj.elements[""x"" + infix + ""_AgentName""];" & vbCrLf & vbTab & vbTab & "if (elm && !ew_HasValue(elm))" & vbCrLf & vbTab & vbTab & vbTab & "return ew_OnError(this, elm, ewLanguage.Phrase(""EnterRequiredField"") + "" - ")
            writer.Write(ew_JsEncode2(AgentsDictionary.AgentName.FldCaption))
            Me.WriteUTF8ResourceString(writer, 4240, 1116, True)
            ' Turns on required-field checking for the client-side object named
            ' AgentsDictionary_add.
            writer.Write(vbCrLf & "AgentsDictionary_add.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            Me.WriteUTF8ResourceString(writer, 5356, 465, True)
            writer.Write(Language.Phrase("Add"))
            writer.Write("&nbsp;")
            writer.Write(Language.Phrase("TblTypeVIEW"))
            writer.Write(AgentsDictionary.TableCaption)
            ' The link target is AgentsDictionary.ReturnUrl, written straight into the href
            ' attribute.
            writer.Write("</p>" & vbCrLf & "<p class=""aspnetmaker""><a href=""")
            writer.Write(AgentsDictionary.ReturnUrl)
            writer.Write(""">")
            writer.Write(Language.Phrase("GoBack"))
            writer.Write("</a></p>" & vbCrLf)
            AgentsDictionary_add.ShowPageHeader()
            AgentsDictionary_add.ShowMessage()
            Me.WriteUTF8ResourceString(writer, 5821, 443, True)
            ' Each field row is written only when that field's Visible is set. The AgentID row,
            ' unlike the other two, has no FieldRequiredIndicator and no client-side check.
            If AgentsDictionary.AgentID.Visible Then
                writer.Write(vbCrLf & vbTab & "<tr id=""r_AgentID""")
                writer.Write(AgentsDictionary.RowAttributes)
                writer.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                writer.Write(AgentsDictionary.AgentID.FldCaption)
                writer.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                writer.Write(AgentsDictionary.AgentID.CellAttributes)
                writer.Write("><span id=""el_AgentID"">" & vbCrLf & "<input type=""text"" name=""x_AgentID"" id=""x_AgentID"" size=""30"" value=""")
                writer.Write(AgentsDictionary.AgentID.EditValue)
                ' The closing quote of value is written on its own, so EditAttributes follows the
                ' value attribute within the same input tag.
                writer.Write("""")
                writer.Write(AgentsDictionary.AgentID.EditAttributes)
                writer.Write(" />" & vbCrLf & "</span>")
                writer.Write(AgentsDictionary.AgentID.CustomMsg)
                writer.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            If AgentsDictionary.LanguageID.Visible Then
                writer.Write(vbCrLf & vbTab & "<tr id=""r_LanguageID""")
                writer.Write(AgentsDictionary.RowAttributes)
                writer.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                writer.Write(AgentsDictionary.LanguageID.FldCaption)
                writer.Write(Language.Phrase("FieldRequiredIndicator"))
                writer.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                writer.Write(AgentsDictionary.LanguageID.CellAttributes)
                writer.Write("><span id=""el_LanguageID"">" & vbCrLf & "<input type=""text"" name=""x_LanguageID"" id=""x_LanguageID"" size=""30"" value=""")
                writer.Write(AgentsDictionary.LanguageID.EditValue)
                writer.Write("""")
                writer.Write(AgentsDictionary.LanguageID.EditAttributes)
                writer.Write(" />" & vbCrLf & "</span>")
                writer.Write(AgentsDictionary.LanguageID.CustomMsg)
                writer.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            If AgentsDictionary.AgentName.Visible Then
                writer.Write(vbCrLf & vbTab & "<tr id=""r_AgentName""")
                writer.Write(AgentsDictionary.RowAttributes)
                writer.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                writer.Write(AgentsDictionary.AgentName.FldCaption)
                writer.Write(Language.Phrase("FieldRequiredIndicator"))
                writer.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                writer.Write(AgentsDictionary.AgentName.CellAttributes)
                ' AgentName uses a textarea, so its EditValue goes between the tags rather than
                ' into a value attribute.
                writer.Write("><span id=""el_AgentName"">" & vbCrLf & "<textarea name=""x_AgentName"" id=""x_AgentName"" cols=""35"" rows=""4""")
                writer.Write(AgentsDictionary.AgentName.EditAttributes)
                writer.Write(">")
                writer.Write(AgentsDictionary.AgentName.EditValue)
                writer.Write("</textarea>" & vbCrLf & "</span>")
                writer.Write(AgentsDictionary.AgentName.CustomMsg)
                writer.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Closes the layout markup and adds the submit button btnAction, whose caption comes
            ' from ew_BtnCaption applied to the AddBtn phrase.
            writer.Write(vbCrLf & "</table>" & vbCrLf & "</div>" & vbCrLf & "</td></tr></table>" & vbCrLf & "<p />" & vbCrLf & "<input type=""submit"" name=""btnAction"" id=""btnAction"" value=""")
            writer.Write(ew_BtnCaption(Language.Phrase("AddBtn")))
            writer.Write(""" />" & vbCrLf & "</form>" & vbCrLf)
            AgentsDictionary_add.ShowPageFooter()
            writer.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ctrl As AgentsDictionaryadd)
            ' Code page 65001 is UTF-8, matching the UTF-8 resource writes in __RenderContent.
            ctrl.CodePage = 65001
            ctrl.MasterPageFile = "masterpage.master"
            Me.InitializeCulture()
            ' Registers the template under the name Content; __BuildControlContent then attaches
            ' the render delegate to the control the template is built into.
            Me.AddContentTemplate("Content", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent)))
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must run before the tree is built and rendered, because __RenderContent reads the
            ' resource through this pointer.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 245301490
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            ' Passes the request straight to the base page, which runs the normal page life cycle.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
