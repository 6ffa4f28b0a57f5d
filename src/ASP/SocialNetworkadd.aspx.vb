' Builds the admin page for adding a social network record. The constructor fills shared state
' once (the page's string resource and the list of files it depends on). FrameworkInitialize wires
' that state in and places a content template on the master page. The template's render delegate
' writes the form by interleaving fixed UTF-8 resource slices with values from the SocialNetwork
' table object and Language phrases. It emits a name text input and an icon upload block, each
' only when that field is visible, and calls SocialNetwork_add for the header, message and footer.
Imports System.Web.UI

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope>
    Public Class SocialNetworkadd
        Inherits Global.SocialNetworkadd

        ''' <summary>
        ''' Set after the first instance fills the two shared fields below, so later instances reuse
        ''' them instead of reading the resource and building the dependency list again.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/admin/SocialNetworkadd.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(5) allocates six slots, indexes 0 to 5, matching the six paths
                ' assigned below: the page, the menu control, the master page and the code file of
                ' each.
                Dim dependencies As String() = New String(5) {}
                dependencies(0) = "~/admin/SocialNetworkadd.aspx"
                dependencies(1) = "~/admin/ewmenu.ascx"
                dependencies(2) = "~/admin/ewmenu.ascx.vb"
                dependencies(3) = "~/admin/masterpage.master"
                dependencies(4) = "~/admin/masterpage.master.vb"
                dependencies(5) = "~/admin/SocialNetworkadd.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, and it is set on every construction, outside the
            ' once-only block.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        <DebuggerNonUserCode>
        Private Sub __BuildControlContent(ctrl As Control)
            ' The content placeholder is drawn by __RenderContent rather than by child controls,
            ' so all of its markup comes from that method.
            ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent))
        End Sub

        Private Sub __RenderContent(writer As HtmlTextWriter, parameterContainer As Control)
            ' Resource slices are read back to back: 0+842 gives 842, 842+335 gives 1177,
            ' 1177+1287 gives 2464, 2464+459 gives 2923, then 2923+461. Changing any length shifts
            ' every later start offset.
            Me.WriteUTF8ResourceString(writer, 0, 842, True)
            ' Captions here go through ew_JsEncode2, while the table headers below write the same
            ' captions without it.
            writer.Write(ew_JsEncode2(SocialNetwork.SocialNetworkName.FldCaption))
            Me.WriteUTF8ResourceString(writer, 842, 335, True)
            writer.Write(ew_JsEncode2(SocialNetwork.SocialNetworkIcon.FldCaption))
            Me.WriteUTF8ResourceString(writer, 1177, 1287, True)
            ' A literal script line placed between two resource slices; it sets ValidateRequired
            ' on the SocialNetwork_add script object.
            writer.Write(vbCrLf & "SocialNetwork_add.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            Me.WriteUTF8ResourceString(writer, 2464, 459, True)
            writer.Write(Language.Phrase("Add"))
            writer.Write("&nbsp;")
            writer.Write(Language.Phrase("TblTypeTABLE"))
            writer.Write(SocialNetwork.TableCaption)
            writer.Write("</p>" & vbCrLf & "<p class=""aspnetmaker""><a href=""")
            writer.Write(SocialNetwork.ReturnUrl)
            writer.Write(""">")
            writer.Write(Language.Phrase("GoBack"))
            writer.Write("</a></p>" & vbCrLf)
            ' Called in this order after the back link is written and before the next resource
            ' slice.
            SocialNetwork_add.ShowPageHeader()
            SocialNetwork_add.ShowMessage()
            Me.WriteUTF8ResourceString(writer, 2923, 461, True)
            ' A field's row is emitted only when Visible is true, so a hidden field leaves no row
            ' at all. FieldRequiredIndicator follows the caption in both rows.
            If SocialNetwork.SocialNetworkName.Visible Then
                writer.Write(vbCrLf & vbTab & "<tr id=""r_SocialNetworkName""")
                writer.Write(SocialNetwork.RowAttributes)
                writer.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                writer.Write(SocialNetwork.SocialNetworkName.FldCaption)
                writer.Write(Language.Phrase("FieldRequiredIndicator"))
                writer.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                writer.Write(SocialNetwork.SocialNetworkName.CellAttributes)
                writer.Write("><span id=""el_SocialNetworkName"">" & vbCrLf & "<input type=""text"" name=""x_SocialNetworkName"" id=""x_SocialNetworkName"" size=""30"" maxlength=""500"" value=""")
                writer.Write(SocialNetwork.SocialNetworkName.EditValue)
                writer.Write("""")
                writer.Write(SocialNetwork.SocialNetworkName.EditAttributes)
                writer.Write(" />" & vbCrLf & "</span>")
                writer.Write(SocialNetwork.SocialNetworkName.CustomMsg)
                writer.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            If SocialNetwork.SocialNetworkIcon.Visible Then
                writer.Write(vbCrLf & vbTab & "<tr id=""r_SocialNetworkIcon""")
                writer.Write(SocialNetwork.RowAttributes)
                writer.Write(">" & vbCrLf & vbTab & vbTab & "<td class=""ewTableHeader"">")
                writer.Write(SocialNetwork.SocialNetworkIcon.FldCaption)
                writer.Write(Language.Phrase("FieldRequiredIndicator"))
                writer.Write("</td>" & vbCrLf & vbTab & vbTab & "<td")
                writer.Write(SocialNetwork.SocialNetworkIcon.CellAttributes)
                writer.Write("><span id=""el_SocialNetworkIcon"">" & vbCrLf & "<div id=""old_x_SocialNetworkIcon"">" & vbCrLf)
                ' With LinkAttributes set, the existing value is wrapped in an anchor; otherwise
                ' it is written bare. In both branches nothing is written when the stored upload
                ' value is DBNull, leaving the old_ div empty.
                If ew_NotEmpty(SocialNetwork.SocialNetworkIcon.LinkAttributes) Then
                    If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                        writer.Write(vbCrLf & "<a")
                        writer.Write(SocialNetwork.SocialNetworkIcon.LinkAttributes)
                        writer.Write(">")
                        writer.Write(SocialNetwork.SocialNetworkIcon.EditValue)
                        writer.Write("</a>" & vbCrLf)
                    End If
                Else
                    If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                        writer.Write(SocialNetwork.SocialNetworkIcon.EditValue)
                        writer.Write(vbCrLf)
                    End If
                End If
                writer.Write(vbCrLf & "</div>" & vbCrLf & "<div id=""new_x_SocialNetworkIcon"">" & vbCrLf)
                ' When a stored icon exists, the user picks Keep (1, preselected), Remove (2,
                ' disabled) or Replace (3). With no stored icon, a hidden field fixes the posted
                ' action at 3.
                If Not IsDBNull(SocialNetwork.SocialNetworkIcon.Upload.DbValue) Then
                    writer.Write(vbCrLf & "<label><input type=""radio"" name=""a_SocialNetworkIcon"" id=""a_SocialNetworkIcon"" value=""1"" checked=""checked"">")
                    writer.Write(Language.Phrase("Keep"))
                    writer.Write("</label>&nbsp;" & vbCrLf & "<label><input type=""radio"" name=""a_SocialNetworkIcon"" id=""a_SocialNetworkIcon"" value=""2"" disabled=""disabled"">")
                    writer.Write(Language.Phrase("Remove"))
                    writer.Write("</label>&nbsp;" & vbCrLf & "<label><input type=""radio"" name=""a_SocialNetworkIcon"" id=""a_SocialNetworkIcon"" value=""3"">")
                    writer.Write(Language.Phrase("Replace"))
                    writer.Write("</label><br />" & vbCrLf)
                Else
                    writer.Write(vbCrLf & "<input type=""hidden"" name=""a_SocialNetworkIcon"" id=""a_SocialNetworkIcon"" value=""3"">" & vbCrLf)
                End If
                ' Set before EditAttributes is written below, so the file input carries this
                ' handler. Choosing a file checks radio index 2, which is Replace. The guard does
                ' nothing when only the hidden field exists.
                SocialNetwork.SocialNetworkIcon.EditAttrs("onchange") = "if (this.form.a_SocialNetworkIcon[2]) this.form.a_SocialNetworkIcon[2].checked=true;"
                writer.Write(vbCrLf & "<input type=""file"" name=""x_SocialNetworkIcon"" id=""x_SocialNetworkIcon"" size=""30""")
                writer.Write(SocialNetwork.SocialNetworkIcon.EditAttributes)
                writer.Write(">" & vbCrLf & "</div>" & vbCrLf & "</span>")
                writer.Write(SocialNetwork.SocialNetworkIcon.CustomMsg)
                writer.Write("</td>" & vbCrLf & vbTab & "</tr>" & vbCrLf)
            End If
            ' Closes the table and the wrapping markup opened in earlier resource slices, then
            ' writes the submit button and ends the form.
            writer.Write(vbCrLf & "</table>" & vbCrLf & "</div>" & vbCrLf & "</td></tr></table>" & vbCrLf & "<p />" & vbCrLf & "<input type=""submit"" name=""btnAction"" id=""btnAction"" value=""")
            writer.Write(ew_BtnCaption(Language.Phrase("AddBtn")))
            writer.Write(""" />" & vbCrLf & "</form>" & vbCrLf)
            SocialNetwork_add.ShowPageFooter()
            writer.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
        End Sub

        <DebuggerNonUserCode>
        Private Sub __BuildControlTree(ctrl As SocialNetworkadd)
            ' Code page 65001 is UTF-8, matching the UTF-8 resource writes used during rendering.
            ctrl.CodePage = 65001
            ctrl.MasterPageFile = "masterpage.master"
            Me.InitializeCulture()
            ' The template named Content supplies the placeholder body; its builder only attaches
            ' the render delegate.
            Me.AddContentTemplate("Content", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent)))
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        <DebuggerNonUserCode>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The resource pointer must be set before the tree is built and rendered, since every
            ' WriteUTF8ResourceString call reads its slice from it.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            ' Registers the shared six-path list gathered in the constructor as this page's file
            ' dependencies.
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -568722509
        End Function

        <DebuggerNonUserCode>
        Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
