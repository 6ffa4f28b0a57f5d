<%@ Register TagPrefix="uc1" TagName="ewmenu" src="ewmenu.ascx" %>
<%@ Page Language="vb" validateRequest="false" CodePage="65001" MasterPageFile="masterpage.master" AutoEventWireup="false" CodeBehind="WebsiteInfoSocialNetworkedit.aspx.vb" Inherits="WebsiteInfoSocialNetworkedit" %>
<asp:Content id="Content" ContentPlaceHolderID="Content" runat="Server">
<script type="text/javascript">
var WebsiteInfoSocialNetwork_edit = new ew_Form("WebsiteInfoSocialNetwork_edit");

// Validate form
WebsiteInfoSocialNetwork_edit.Validate = function(fobj) {
	if (!this.ValidateRequired)
		return true; // ignore validation
	var i, elm, aelm, infix;
	var rowcnt = (this.ValidateRowIndex) ? this.ValidateRowCnt : 0;
	for (i=0; i<=rowcnt; i++) {
		infix = (this.ValidateRowIndex) ? "_" + String(eval(this.ValidateRowIndex) + i) : "";
		elm = this.GetElements("x" + infix + "_SocialNetworkID");
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(WebsiteInfoSocialNetwork.SocialNetworkID.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_Link"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(WebsiteInfoSocialNetwork.Link.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_Sort"];
		if (elm && elm.type != "hidden" && !ew_CheckInteger(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(WebsiteInfoSocialNetwork.Sort.FldErrMsg) %>");

		// Set up row object
		var row = {};
		this.Row = row;
		this.SetupRowIndex(i);

		// Fire Form_CustomValidate event
		if (!this.Form_CustomValidate(fobj))
			return false;
	}

	// Process detail forms
	var dfs = ["x" + infix + "_SocialNetworkID", "x" + infix + "_Link", "x" + infix + "_Sort"];
	for (var i=0; i<dfs.length; i++) {
		dfelm = this.GetElements(dfs[i]);
		if (dfelm && !ew_ValidateForm(dfelm.form))
			return false;
	}
	return true;
}

// Form_CustomValidate event
WebsiteInfoSocialNetwork_edit.Form_CustomValidate = function(fobj) { // DO NOT CHANGE THIS LINE!

	// Your custom validation code here, return false if invalid.
	return true;
}

WebsiteInfoSocialNetwork_edit.ValidateRequired = true; // uses JavaScript validation
</script>

<p><span id="ewPageCaption"><%=  Language.Phrase("Edit") %>&nbsp;<%=  Language.Phrase("TblTypeTABLE") %><%=  WebsiteInfoSocialNetwork.TableCaption %></p>
<p class="aspnetmaker"><a href="<%=  WebsiteInfoSocialNetwork.ReturnUrl %>"><%= Language.Phrase("GoBack")%></a></p>
<% WebsiteInfoSocialNetwork_edit.ShowPageHeader() %>
<% WebsiteInfoSocialNetwork_edit.ShowMessage %>
<form method="post" name="WebsiteInfoSocialNetwork_edit" id="WebsiteInfoSocialNetwork_edit" action="?" onsubmit="return ew_ValidateForm(this);">
<input type="hidden" name="a_edit" id="a_edit" value="U">
<div class="ewEditDiv"><!-- page* -->
<table class="aspnetmaker">
<% If WebsiteInfoSocialNetwork.SocialNetworkID.Visible Then ' SocialNetworkID %>
	<tr id="r_SocialNetworkID"<%= WebsiteInfoSocialNetwork.RowAttributes %>>
		<td class="ewTableHeader"><%= WebsiteInfoSocialNetwork.SocialNetworkID.FldCaption %><%= Language.Phrase("FieldRequiredIndicator") %></td>
		<td<%= WebsiteInfoSocialNetwork.SocialNetworkID.CellAttributes%>><span id="el_SocialNetworkID">
<select id="x_SocialNetworkID" name="x_SocialNetworkID"<%= WebsiteInfoSocialNetwork.SocialNetworkID.EditAttributes %>>
<%
emptywrk = True
If ew_IsArrayList(WebsiteInfoSocialNetwork.SocialNetworkID.EditValue) Then
	alwrk = CType(WebsiteInfoSocialNetwork.SocialNetworkID.EditValue, ArrayList)
	For i As Integer = 0 To alwrk.Count - 1
		odwrk = CType(alwrk(i), OrderedDictionary)
		If ew_SameStr(odwrk(0), WebsiteInfoSocialNetwork.SocialNetworkID.CurrentValue) Then
			selwrk = " selected=""selected"""
			emptywrk = False
		Else
			selwrk = ""
		End If
%>
<option value="<%= ew_HtmlEncode(odwrk(0)) %>"<%= selwrk %>>
<%= odwrk(1)%>
</option>
<%
	Next
End If
%>
</select>
</span><%= WebsiteInfoSocialNetwork.SocialNetworkID.CustomMsg %></td>
	</tr>
<% End If %>
<% If WebsiteInfoSocialNetwork.Link.Visible Then ' Link %>
	<tr id="r_Link"<%= WebsiteInfoSocialNetwork.RowAttributes %>>
		<td class="ewTableHeader"><%= WebsiteInfoSocialNetwork.Link.FldCaption %><%= Language.Phrase("FieldRequiredIndicator") %></td>
		<td<%= WebsiteInfoSocialNetwork.Link.CellAttributes%>><span id="el_Link">
<input type="text" name="x_Link" id="x_Link" size="85" maxlength="500" value="<%= WebsiteInfoSocialNetwork.Link.EditValue %>"<%= WebsiteInfoSocialNetwork.Link.EditAttributes %> />
</span><%= WebsiteInfoSocialNetwork.Link.CustomMsg %></td>
	</tr>
<% End If %>
<% If WebsiteInfoSocialNetwork.Sort.Visible Then ' Sort %>
	<tr id="r_Sort"<%= WebsiteInfoSocialNetwork.RowAttributes %>>
		<td class="ewTableHeader"><%= WebsiteInfoSocialNetwork.Sort.FldCaption %></td>
		<td<%= WebsiteInfoSocialNetwork.Sort.CellAttributes%>><span id="el_Sort">
<input type="text" name="x_Sort" id="x_Sort" size="30" value="<%= WebsiteInfoSocialNetwork.Sort.EditValue %>"<%= WebsiteInfoSocialNetwork.Sort.EditAttributes %> />
</span><%= WebsiteInfoSocialNetwork.Sort.CustomMsg %></td>
	</tr>
<% End If %>
<% If WebsiteInfoSocialNetwork.Show.Visible Then ' Show %>
	<tr id="r_Show"<%= WebsiteInfoSocialNetwork.RowAttributes %>>
		<td class="ewTableHeader"><%= WebsiteInfoSocialNetwork.Show.FldCaption %></td>
		<td<%= WebsiteInfoSocialNetwork.Show.CellAttributes%>><span id="el_Show">
<%
If ew_SameStr(WebsiteInfoSocialNetwork.Show.CurrentValue, "1") Then
	selwrk = " checked=""checked"""
Else
	selwrk = ""
End If
%>
<input type="checkbox" name="x_Show" id="x_Show" value="1"<%=selwrk%><%= WebsiteInfoSocialNetwork.Show.EditAttributes %> />
</span><%= WebsiteInfoSocialNetwork.Show.CustomMsg %></td>
	</tr>
<% End If %>
</table>
</div>
</td></tr></table>
<input type="hidden" name="x_ID" id="x_ID" value="<%=  ew_HtmlEncode(WebsiteInfoSocialNetwork.ID.CurrentValue) %>" />
<p />
<input type="submit" name="btnAction" id="btnAction" value="<%= ew_BtnCaption(Language.Phrase("EditBtn")) %>" />
</form>
<% WebsiteInfoSocialNetwork_edit.ShowPageFooter() %>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
//-->
</script>
</asp:Content>
