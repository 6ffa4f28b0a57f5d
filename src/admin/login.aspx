<%@ Page Language="VB" MasterPageFile="masterpage.master" CodeBehind="login.aspx.vb" Inherits="login" CodePage="65001" %>
<asp:Content ID="Content1" Runat="server" ContentPlaceHolderID="Content">
<p><span class="aspnetmaker"><%= Language.Phrase("Login") %></span></p>
<% login_page.ShowMessage() %>
<form name="flogin" id="flogin" action="login.aspx" method="post">
<table class="ewTable">
	<tr><td><label for="username"><%= Language.Phrase("UserName") %></label></td><td><input type="text" name="username" id="username" value="<%= ew_HtmlEncode(login_page.sUsername) %>" /></td></tr>
	<tr><td><label for="password"><%= Language.Phrase("Password") %></label></td><td><input type="password" name="password" id="password" /></td></tr>
	<tr><td></td><td><label><input type="checkbox" name="rememberme" id="rememberme" value="a" /><%= Language.Phrase("RememberMe") %></label></td></tr>
</table>
<p><input type="submit" name="btnLogin" id="btnLogin" value="<%= ew_BtnCaption(Language.Phrase("LoginBtn")) %>" /></p>
</form>
</asp:Content>
