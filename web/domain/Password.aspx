<%@ Page Language="C#" Inherits="BelriZo.Password2" %>
<form id="Form1" method="post" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" /></td></tr>
<tr><td><asp:Label id="lblOldPass" runat="server" /></td><td><asp:TextBox id="txtOldPass" runat="server" TextMode="Password" /></td></tr>
<tr><td><asp:Label id="lblNewPass" runat="server" /></td><td><asp:TextBox id="txtPass" runat="server" TextMode="Password" /></td></tr>
<tr><td><asp:Label id="lblNewPass2" runat="server" /></td><td><asp:TextBox id="txtPass2" runat="server" TextMode="Password" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <asp:Button id="btnCancel" runat="server" OnClientClick="location='main.aspx';return false;" /></td></tr>
</table>
</form>
