<%@ Page Language="C#" Inherits="BelriZo.Password" %>
<form id="Form1" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" /></td></tr>
<tr><td><asp:Label id="lblOldPass" runat="server" /></td><td><asp:TextBox id="txtOldPass" TextMode="Password" runat="server" /></td></tr>
<tr><td><asp:Label id="lblNewPass" runat="server" /></td><td><asp:TextBox id="txtNewPass1" TextMode="Password" runat="server" /></td></tr>
<tr><td><asp:Label id="lblNewPass2" runat="server" /></td><td><asp:TextBox id="txtNewPass2" TextMode="Password" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /></td></tr>
</table>
</form>
