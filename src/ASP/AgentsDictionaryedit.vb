' Renders the admin edit form for one AgentsDictionary record inside the master page's Content
' placeholder. The constructor loads the shared string resource and the file dependency list once
' per type, guarded by the __initialized flag. FrameworkInitialize then points the page at that
' resource, builds the control tree and registers the dependencies. The control tree attaches
' __RenderContent as the content's render delegate. The form is therefore written only at render
' time, mixing fixed markup read from the resource with captions, values and attributes from
' AgentsDictionary and Language.
Option Strict On
Option Explicit On


Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScopeAttribute()> _
    Public Class AgentsDictionaryedit
        Inherits Global.AgentsDictionaryedit
        ''' <summary>
        ''' Shared by all instances of the page; the first constructor sets it to True after storing
        ''' the resource and dependencies, so later instances skip that work.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object
        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/admin/AgentsDictionaryedit.aspx"
            If Not AgentsDictionaryedit.__initialized Then
                AgentsDictionaryedit.__stringResource = Me.ReadStringResource
                ' dependencies(5) declares six slots, indices 0 through 5, one for each path
                ' below: the page, its menu control, the master page and their code files.
                Dim dependencies(5) As String
                dependencies(0) = "~/admin/AgentsDictionaryedit.aspx"
                dependencies(1) = "~/admin/ewmenu.ascx"
                dependencies(2) = "~/admin/ewmenu.ascx.vb"
                dependencies(3) = "~/admin/masterpage.master"
                dependencies(4) = "~/admin/masterpage.master.vb"
                dependencies(5) = "~/admin/AgentsDictionaryedit.aspx.vb"
                AgentsDictionaryedit.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                AgentsDictionaryedit.__initialized = True
            End If
            ' This runs on every construction, outside the one-time block; ScriptTimeout is
            ' measured in seconds.
            Me.Server.ScriptTimeout = 30000000
        End Sub
        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub __BuildControlContent(ByVal __ctrl As System.Web.UI.Control)
            ' The content is not built as child controls; when the placeholder renders, it calls
            ' __RenderContent with its writer.
            __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf Me.__RenderContent))
        End Sub
        Private Sub __RenderContent(ByVal __w As System.Web.UI.HtmlTextWriter, ByVal parameterContainer As System.Web.UI.Control)
            ' Each pair is an offset and a length into the string resource set in FrameworkInitialize, and the
            ' blocks run back to back: 9217 + 864 = 10081, 10081 + 1117 = 11198, and 11198 + 467 =
            ' 11665. Editing the markup moves every later offset.
            Me.WriteUTF8ResourceString(__w, 9217, 864, True)
            ' Captions and error messages are placed inside the client-side validation script.
            ' Each preceding literal ends by opening a JavaScript string argument, and the
            ' following Write begins with the quote that closes it.
            __w.Write(ew_JsEncode2(AgentsDictionary.LanguageID.FldCaption))
            __w.Write(""");" & vbCrLf & "		elm = fobj.elements[""x"" + infix + ""_LanguageID""];" & vbCrLf & "		if (elm && elm.type != ""hidden"" && !ew_CheckInteger(elm.value)) // skip hidden field" & vbCrLf & "			return ew_OnError(this, elm, """)
            __w.Write(ew_JsEncode2(AgentsDictionary.LanguageID.FldErrMsg))
            __w.Write(""");" & vbCrLf & "		elm = fobj.elements[""x"" + infix + ""_AgentName""];" & vbCrLf & "		if (elm && !ew_HasValue(elm))" & vbCrLf & "			return ew_OnError(this, elm, ewLanguage.Phrase(""EnterRequiredField"") + "" - ")
            __w.Write(ew_JsEncode2(AgentsDictionary.AgentName.FldCaption))
            Me.WriteUTF8ResourceString(__w, 10081, 1117, True)
            ' This literal sits between two resource blocks, so where it lands in the output
            ' depends on those block boundaries.
            __w.Write(vbCrLf & "AgentsDictionary_edit.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            Me.WriteUTF8ResourceString(__w, 11198, 467, True)
            __w.Write(Language.Phrase("Edit"))
            __w.Write("&nbsp;")
            __w.Write(Language.Phrase("TblTypeVIEW"))
            __w.Write(AgentsDictionary.TableCaption)
            __w.Write("</p>" & vbCrLf & "<p class=""aspnetmaker""><a href=""")
            __w.Write(AgentsDictionary.ReturnUrl)
            __w.Write(""">")
            __w.Write(Language.Phrase("GoBack"))
            __w.Write("</a></p>" & vbCrLf)
            ' Both calls run mid-render, after the Go Back link and before the resource block that
            ' opens the form body; neither receives the writer.
            AgentsDictionary_edit.ShowPageHeader()
            AgentsDictionary_edit.ShowMessage()
            Me.WriteUTF8ResourceString(__w, 11665, 520, True)
            ' AgentID goes through ew_HtmlEncode into the value attribute whose opening text ends
            ' the preceding resource block.
            __w.Write(ew_HtmlEncode(AgentsDictionary.AgentID.CurrentValue))
            __w.Write(""" />" & vbCrLf)
            ' Each field row is written only when its Visible flag is set; a field that is not
            ' visible gets no row and no input, so the browser posts no value for it.
            If AgentsDictionary.LanguageID.Visible Then ' LanguageID
                __w.Write(vbCrLf & "	<tr id=""r_LanguageID""")
                __w.Write(AgentsDictionary.RowAttributes)
                __w.Write(">" & vbCrLf & "		<td class=""ewTableHeader"">")
                __w.Write(AgentsDictionary.LanguageID.FldCaption)
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & "		<td")
                __w.Write(AgentsDictionary.LanguageID.CellAttributes)
                __w.Write("><span id=""el_LanguageID"">" & vbCrLf & "<input type=""text"" name=""x_LanguageID"" id=""x_LanguageID"" size=""30"" value=""")
                ' EditValue fills the value attribute opened by the previous literal; the next
                ' Write closes that quote before EditAttributes is appended.
                __w.Write(AgentsDictionary.LanguageID.EditValue)
                __w.Write("""")
                __w.Write(AgentsDictionary.LanguageID.EditAttributes)
                __w.Write(" />" & vbCrLf & "</span>")
                __w.Write(AgentsDictionary.LanguageID.CustomMsg)
                __w.Write("</td>" & vbCrLf & "	</tr>" & vbCrLf)
            End If
            If AgentsDictionary.AgentName.Visible Then ' AgentName
                __w.Write(vbCrLf & "	<tr id=""r_AgentName""")
                __w.Write(AgentsDictionary.RowAttributes)
                __w.Write(">" & vbCrLf & "		<td class=""ewTableHeader"">")
                __w.Write(AgentsDictionary.AgentName.FldCaption)
                __w.Write(Language.Phrase("FieldRequiredIndicator"))
                __w.Write("</td>" & vbCrLf & "		<td")
                __w.Write(AgentsDictionary.AgentName.CellAttributes)
                ' AgentName uses a textarea, so EditAttributes go inside the opening tag and
                ' EditValue goes between the tags rather than into a value attribute.
                __w.Write("><span id=""el_AgentName"">" & vbCrLf & "<textarea name=""x_AgentName"" id=""x_AgentName"" cols=""35"" rows=""4""")
                __w.Write(AgentsDictionary.AgentName.EditAttributes)
                __w.Write(">")
                __w.Write(AgentsDictionary.AgentName.EditValue)
                __w.Write("</textarea>" & vbCrLf & "</span>")
                __w.Write(AgentsDictionary.AgentName.CustomMsg)
                __w.Write("</td>" & vbCrLf & "	</tr>" & vbCrLf)
            End If
            ' DictionaryID is sent as a hidden input after the table, alongside the AgentID hidden
            ' field written earlier, so both identifiers are posted on submit.
            __w.Write(vbCrLf & "</table>" & vbCrLf & "</div>" & vbCrLf & "</td></tr></table>" & vbCrLf & "<input type=""hidden"" name=""x_DictionaryID"" id=""x_DictionaryID"" value=""")
            __w.Write(ew_HtmlEncode(AgentsDictionary.DictionaryID.CurrentValue))
            __w.Write(""" />" & vbCrLf & "<p />" & vbCrLf & "<input type=""submit"" name=""btnAction"" id=""btnAction"" value=""")
            __w.Write(ew_BtnCaption(Language.Phrase("EditBtn")))
            __w.Write(""" />" & vbCrLf & "</form>" & vbCrLf)
            AgentsDictionary_edit.ShowPageFooter()
            ' The closing script block contains only comments, so it runs nothing in the browser.
            __w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
        End Sub
        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub __BuildControlTree(ByVal __ctrl As AgentsDictionaryedit)
            ' 65001 is the UTF-8 code page, matching the WriteUTF8ResourceString calls that emit
            ' the fixed markup.
            __ctrl.CodePage = 65001
            __ctrl.MasterPageFile = "masterpage.master"
            Me.InitializeCulture()
            ' The name "Content" must match a placeholder in masterpage.master for this template
            ' to appear.
            Me.AddContentTemplate("Content", New System.Web.UI.CompiledTemplateBuilder(AddressOf Me.__BuildControlContent))
            Dim __parser As System.Web.UI.IParserAccessor = __ctrl
            __parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
        End Sub
        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' This must run before the control tree is built and the page renders, because every
            ' WriteUTF8ResourceString offset reads from this resource. It depends on the
            ' constructor having already filled __stringResource.
            Me.SetStringResourcePointer(AgentsDictionaryedit.__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(AgentsDictionaryedit.__fileDependencies)
        End Sub
        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function GetTypeHashCode() As Integer
            Return 696546713
        End Function
        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
