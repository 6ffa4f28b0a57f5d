<%@ Page ClassName="ApplicationServicesedit" Language="vb" MasterPageFile="masterpage.master" CodeBehind="../ApplicationServicesedit.aspx.vb" Inherits="ApplicationServicesedit" CodePage="65001" %>
<asp:Content ID="Content1" Runat="server" ContentPlaceHolderID="Content">
<script type="text/javascript">
var ApplicationServices_edit = new ew_Form("ApplicationServices_edit");

// Validate form
ApplicationServices_edit.Validate = function(fobj) {
	if (!this.ValidateRequired)
		return true; // ignore validation
	var infix = "";
	var elm, aelm, felm, uelm, addcnt = 0;
	var $ = jQuery;
		elm = fobj.elements["x" + infix + "_ApplicationID"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(ApplicationServices.ApplicationID.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_ServiceName"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(ApplicationServices.ServiceName.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_ServiceDescription"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(ApplicationServices.ServiceDescription.FldCaption) %>");

	// Call Form Custom Validate event
	if (!this.Form_CustomValidate(fobj))
		return false;
	return true;
}

// Form_CustomValidate event
ApplicationServices_edit.Form_CustomValidate =
 function(fobj) { // DO NOT CHANGE THIS LINE!

 	// Your custom validation code here, return false if invalid. 
 	return true;
 }
// Use JavaScript validation
ApplicationServices_edit.ValidateRequired = true; // uses JavaScript validation

</script>
<script type="text/javascript">
<!--

//-->
</script>
<p><span class="aspnetmaker"><%= Language.Phrase("Edit") %>&nbsp;<%= Language.Phrase("TblTypeTABLE") %><%= ApplicationServices.TableCaption %></p>
<p class="aspnetmaker"><a href="<%= ApplicationServices.ReturnUrl %>"><%= Language.Phrase("GoBack") %></a></p>
<%
ApplicationServices_edit.ShowPageHeader()
ApplicationServices_edit.ShowMessage()
%>
<form name="ApplicationServices_edit" id="ApplicationServices_edit" action="<%= ew_CurrentPage() %>" method="post" onsubmit="return ew_ValidateForm(this);">
<p>
<input type="hidden" name="t" id="t" value="ApplicationServices">
<input type="hidden" name="a_edit" id="a_edit" value="U">
<table cellspacing="0" class="ewGrid">
	<tr>
		<td>
<div style="overflow: auto;"> <!-- Table container -->
<table id="tbl_ApplicationServicesedit" cellspacing="0" class="ewTable">
<% If ApplicationServices.ApplicationID.Visible Then ' ApplicationID %>
	<tr id="r_ApplicationID"<%= ApplicationServices.RowAttributes %>>
		<td class="ewTableHeader"><%= ApplicationServices.ApplicationID.FldCaption %><%= Language.Phrase("FieldRequiredIndicator") %></td>
		<td<%= ApplicationServices.ApplicationID.CellAttributes %>><span id="el_ApplicationID">
<select id="x_ApplicationID" name="x_ApplicationID"<%= ApplicationServices.ApplicationID.EditAttributes %>>
<%
emptywrk = True
If ew_IsArrayList(ApplicationServices.ApplicationID.EditValue) Then
	alwrk = CType(ApplicationServices.ApplicationID.EditValue, System.Collections.ArrayList)
	For i0 As Integer = 0 To alwrk.Count - 1
		odwrk = CType(alwrk(i0), System.Collections.Specialized.OrderedDictionary)
		If ew_SameStr(odwrk(0), ApplicationServices.ApplicationID.CurrentValue) Then
			selwrk = " selected=""selected"""
			emptywrk = False
		Else
			selwrk = ""
		End If
%>
<option value="<%= ew_HtmlEncode(odwrk(0)) %>"<%= selwrk%>>
<%= ew_HtmlEncode(odwrk(1)) %>
</option>
<%
	Next
End If
%>
</select>
</span><%= ApplicationServices.ApplicationID.CustomMsg %></td>
	</tr>
<% End If %>
<% If ApplicationServices.ServiceName.Visible Then ' ServiceName %>
	<tr id="r_ServiceName"<%= ApplicationServices.RowAttributes %>>
		<td class="ewTableHeader"><%= ApplicationServices.ServiceName.FldCaption %><%= Language.Phrase("FieldRequiredIndicator") %></td>
		<td<%= ApplicationServices.ServiceName.CellAttributes %>><span id="el_ServiceName">
<input type="text" name="x_ServiceName" id="x_ServiceName" size="80" maxlength="500" value="<%= ApplicationServices.ServiceName.EditValue %>"<%= ApplicationServices.ServiceName.EditAttributes %> />
</span><%= ApplicationServices.ServiceName.CustomMsg %></td>
	</tr>
<% End If %>
<% If ApplicationServices.ServiceDescription.Visible Then ' ServiceDescription %>
	<tr id="r_ServiceDescription"<%= ApplicationServices.RowAttributes %>>
		<td class="ewTableHeader"><%= ApplicationServices.ServiceDescription.FldCaption %><%= Language.Phrase("FieldRequiredIndicator") %></td>
		<td<%= ApplicationServices.ServiceDescription.CellAttributes %>><span id="el_ServiceDescription">
<textarea name="x_ServiceDescription" id="x_ServiceDescription" cols="35" rows="4"<%= ApplicationServices.ServiceDescription.EditAttributes %>><%= ApplicationServices.ServiceDescription.EditValue %></textarea>
</span><%= ApplicationServices.ServiceDescription.CustomMsg %></td>
	</tr>
<% End If %>
</table>
</div>
</td></tr></table>
<input type="hidden" name="x_ApplicationServiceID" id="x_ApplicationServiceID" value="<%= ew_HtmlEncode(ApplicationServices.ApplicationServiceID.CurrentValue) %>" />
<p />
<input type="submit" name="btnAction" id="btnAction" value="<%=ew_BtnCaption(Language.Phrase("EditBtn")) %>" />
</form>
<% ApplicationServices_edit.ShowPageFooter() %>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
</asp:Content>
