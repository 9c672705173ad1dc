<%@ Page Language="C#" Inherits="BelriZo.Domain_Share" %>
<form id="Form1" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" />: <asp:Label id="lblDomain" runat="server" /></td></tr>
<tr><td><asp:TextBox id="txtCName" runat="server" /></td><td><asp:Button id="Button1" runat="server" /></td></tr>
<tr><td><asp:ListBox id="lstCName" Rows="8" Width="200" AutoPostBack="true" runat="server" /></td><td valign="top"><asp:Button id="btnDelete" Enabled="false" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="Button2" runat="server" /> <asp:Button id="Button3" OnClientClick="location.href='domain_list.aspx';return false;" runat="server" /></td></tr>
</table>
</form>
