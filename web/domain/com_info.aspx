<%@ Page Language="C#" Inherits="BelriZo.Com_Info" %>
<form id="Form1" method="post" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" /></td></tr>
<tr><td><asp:Label id="lblName" runat="server" /> *</td><td><asp:TextBox id="txtName" runat="server" Columns="40" /></td></tr>
<tr><td><asp:Label id="lblAddress" runat="server" /> *</td><td><asp:TextBox id="txtAddress" runat="server" Columns="40" /></td></tr>
<tr><td><asp:Label id="lblLinkman" runat="server" /> *</td><td><asp:TextBox id="txtLinkman" runat="server" Columns="40" /></td></tr>
<tr><td><asp:Label id="lblTel" runat="server" /> *</td><td><asp:TextBox id="txtTel" runat="server" Columns="40" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <asp:Button id="btnCancel" runat="server" OnClientClick="location='main.aspx';return false;" /></td></tr>
</table>
</form>
