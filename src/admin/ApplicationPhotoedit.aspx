<%@ Page Language="VB" MasterPageFile="masterpage.master" CodeBehind="ApplicationPhotoedit.aspx.vb" Inherits="ApplicationPhotoedit" ResponseEncoding="utf-8" ValidateRequest="False" UICulture="En-US" Culture="En-US" %>
<%@ Import Namespace="AspNetMaker9_Travel_System_Centralized" %>
<asp:Content ID="ewContent" ContentPlaceHolderId="Content" Runat="Server">
    <script language="JavaScript" type="text/javascript">
        var ApplicationPhoto_edit = new ew_Form("ApplicationPhoto_edit");

// Validate form
ApplicationPhoto_edit.Validate = function(fobj) {
	if (!this.ValidateRequired)
		return true;
	var i, elm, aelm, infix;
	var rowcnt = 0;
	for (i = 0; i <= rowcnt; i++) {
		infix = (rowcnt > 0) ? "_" + String(i) : "";
	elm = fobj.elements["x" + infix + "_ApplicationID"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%=ew_JsEncode2(ApplicationPhoto.ApplicationID.FldCaption)%>");
		elm = fobj.elements["x" + infix + "_Name_AR"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%=ew_JsEncode2(ApplicationPhoto.Name_AR.FldCaption)%>");

	elm = fobj.elements["x" + infix + "_Photo"];
	elm = fobj.elements["a" + infix + "_Photo"];
		if (elm && !ew_HasValue2(elm) && ew_HasValue(fobj.elements["x" + infix + "_Photo"]))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%=ew_JsEncode2(ApplicationPhoto.Photo.FldCaption)%>");
	elm = fobj.elements["x" + infix + "_Sort"];
		if (elm && !ew_CheckInteger(elm.value))
			return ew_OnError(this, elm, "<%=ew_JsEncode2(ApplicationPhoto.Sort.FldErrMsg)%>");

	// Set up row object
	ew_ElementsToRow(fobj, infix);

	// Fire Form_CustomValidate event
	if (!this.Form_CustomValidate(fobj))
		return false;
	}
	return true;
}

// Form_CustomValidate event
ApplicationPhoto_edit.Form_CustomValidate =
 function(fobj) { // DO NOT CHANGE THIS LINE!

 	// Your custom validation code here, return false if invalid.
 	return true;
 }

// Use JavaScript validation or not
ApplicationPhoto_edit.ValidateRequired = true; // uses JavaScript validation
    </script>
<p class="aspnetmaker"><%=Language.Phrase("Edit")%>&nbsp;<%=Language.Phrase("TblTypeTABLE")%><%=ApplicationPhoto.TableCaption%></p>
<p class="aspnetmaker"><a href="<%=ApplicationPhoto.ReturnUrl%>"><%=Language.Phrase("GoBack")%></a></p>
<%
ApplicationPhoto_edit.ShowPageHeader()
ApplicationPhoto_edit.ShowMessage()
%>
<form name="fApplicationPhotoedit" id="fApplicationPhotoedit"
 action="ApplicationPhotoedit.aspx" method="post"
 enctype="multipart/form-data"
 onsubmit="return ApplicationPhoto_edit.Validate(this);">
<p>
<input type="hidden" name="a_edit" id="a_edit" value="U" />
<div class="ewGrid">
<div class="ewGridMiddlePanel">
<table id="tblApplicationPhotoedit" class="ewTable ewTableSeparate">
<% If ApplicationPhoto.ApplicationID.Visible Then %>
	<tr id="r_ApplicationID"<%=ApplicationPhoto.RowAttributes%>>
		<td class="ewTableHeader"><%=ApplicationPhoto.ApplicationID.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=ApplicationPhoto.ApplicationID.CellAttributes%>><span id="el_ApplicationID">
<% If ew_NotEmpty(ApplicationPhoto.ApplicationID.SessionValue) Then %>
<div<%=ApplicationPhoto.ApplicationID.ViewAttributes%>><%=ApplicationPhoto.ApplicationID.ViewValue%></div>
<input type="hidden" id="x_ApplicationID" name="x_ApplicationID" value="<%=ew_HtmlEncode(ApplicationPhoto.ApplicationID.CurrentValue)%>">
<% Else %>
<select id="x_ApplicationID" name="x_ApplicationID"<%=ApplicationPhoto.ApplicationID.EditAttributes%>>
<% emptywrk = True
If ew_IsArrayList(ApplicationPhoto.ApplicationID.EditValue) Then
	alwrk = ApplicationPhoto.ApplicationID.EditValue
	For i As Integer = 0 To alwrk.Count - 1
		odwrk = alwrk.Item(i)
		If ew_SameStr(odwrk(0), ApplicationPhoto.ApplicationID.CurrentValue) Then
			selwrk = " selected=""selected"""
			emptywrk = False
		Else
			selwrk = ""
		End If%>
<option value="<%=ew_HtmlEncode(odwrk(0))%>"<%=selwrk%>>
<%=ew_HtmlEncode(odwrk(1))%>
</option>
<% 	Next
End If %>
</select>
<% End If%>
</span><%=ApplicationPhoto.ApplicationID.CustomMsg%></td>
	</tr>
<% End If
If ApplicationPhoto.Name_AR.Visible Then %>
	<tr id="r_Name_AR"<%=ApplicationPhoto.RowAttributes%>>
		<td class="ewTableHeader"><%=ApplicationPhoto.Name_AR.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=ApplicationPhoto.Name_AR.CellAttributes%>><span id="el_Name_AR">
<input type="text" name="x_Name_AR" id="x_Name_AR" size="85" maxlength="200" value="<%=ew_HtmlEncode(ApplicationPhoto.Name_AR.CurrentValue)%>"<%=ApplicationPhoto.Name_AR.EditAttributes%> />
</span><%=ApplicationPhoto.Name_AR.CustomMsg%></td>
	</tr>
<% End If
If ApplicationPhoto.Name_EN.Visible Then %>
	<tr id="r_Name_EN"<%=ApplicationPhoto.RowAttributes%>>
		<td class="ewTableHeader"><%=ApplicationPhoto.Name_EN.FldCaption%></td>
		<td<%=ApplicationPhoto.Name_EN.CellAttributes%>><span id="el_Name_EN">
<input type="text" name="x_Name_EN" id="x_Name_EN" size="85" maxlength="200" value="<%=ew_HtmlEncode(ApplicationPhoto.Name_EN.CurrentValue)%>"<%=ApplicationPhoto.Name_EN.EditAttributes%> />
</span><%=ApplicationPhoto.Name_EN.CustomMsg%></td>
	</tr>
<% End If
If ApplicationPhoto.Photo.Visible Then %>
	<tr id="r_Photo"<%=ApplicationPhoto.RowAttributes%>>
		<td class="ewTableHeader"><%=ApplicationPhoto.Photo.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=ApplicationPhoto.Photo.CellAttributes%>><span id="el_Photo">
<div id="old_x_Photo">
<% If ew_NotEmpty(ApplicationPhoto.Photo.LinkAttributes) Then
If Not IsDBNull(ApplicationPhoto.Photo.Upload.DbValue) Then%>
<a<%=ApplicationPhoto.Photo.LinkAttributes%>><%=ApplicationPhoto.Photo.EditValue%></a>
<% End If
Else
If Not IsDBNull(ApplicationPhoto.Photo.Upload.DbValue) Then %><%=ApplicationPhoto.Photo.EditValue%>
<% End If
End If%>
</div>
<div id="new_x_Photo">
<% If Not IsDBNull(ApplicationPhoto.Photo.Upload.DbValue) Then %>
<label><input type="radio" name="a_Photo" id="a_Photo" value="1" checked="checked"><%=Language.Phrase("Keep")%></label>&nbsp;
<label><input type="radio" name="a_Photo" id="a_Photo" value="2" disabled="disabled"><%=Language.Phrase("Remove")%></label>&nbsp;
<label><input type="radio" name="a_Photo" id="a_Photo" value="3"><%=Language.Phrase("Replace")%></label><br />
<% Else %>
<input type="hidden" name="a_Photo" id="a_Photo" value="3">
<% End If
ApplicationPhoto.Photo.EditAttrs("onchange") = "if (this.form.a_Photo[2]) this.form.a_Photo[2].checked=true;"%>
<input type="file" name="x_Photo" id="x_Photo" size="30"<%=ApplicationPhoto.Photo.EditAttributes%>>
</div>
</span><%=ApplicationPhoto.Photo.CustomMsg%></td>
	</tr>
<% End If
If ApplicationPhoto.Sort.Visible Then %>
	<tr id="r_Sort"<%=ApplicationPhoto.RowAttributes%>>
		<td class="ewTableHeader"><%=ApplicationPhoto.Sort.FldCaption%></td>
		<td<%=ApplicationPhoto.Sort.CellAttributes%>><span id="el_Sort">
<input type="text" name="x_Sort" id="x_Sort" size="30" value="<%=ApplicationPhoto.Sort.EditValue%>"<%=ApplicationPhoto.Sort.EditAttributes%> />
</span><%=ApplicationPhoto.Sort.CustomMsg%></td>
	</tr>
<% End If
If ApplicationPhoto.Show.Visible Then %>
	<tr id="r_Show"<%=ApplicationPhoto.RowAttributes%>>
		<td class="ewTableHeader"><%=ApplicationPhoto.Show.FldCaption%></td>
		<td<%=ApplicationPhoto.Show.CellAttributes%>><span id="el_Show">
<% If ew_SameStr(ApplicationPhoto.Show.CurrentValue, "1") Then
		selwrk = " checked=""checked"""
	Else
		selwrk = ""
	End If%>
<input type="checkbox" name="x_Show" id="x_Show" value="1"<%=selwrk%><%=ApplicationPhoto.Show.EditAttributes%> />
</span><%=ApplicationPhoto.Show.CustomMsg%></td>
	</tr>
<% End If%>
</table>
</div>
</td></tr></table>
<input type="hidden" name="x_PhotoID" id="x_PhotoID" value="<%=ew_HtmlEncode(ApplicationPhoto.PhotoID.CurrentValue)%>" />
<p />
<input type="submit" name="btnAction" id="btnAction" value="<%=ew_BtnCaption(Language.Phrase("EditBtn"))%>" />
</form>
<% ApplicationPhoto_edit.ShowPageFooter()%>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
</asp:Content>
