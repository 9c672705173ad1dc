<%@ Page Language="C#" Inherits="BelriZo.Register" %>
<form id="Form1" method="post" runat="server">
<table class="form" align="center">
<tr><td>User name</td><td><input type="text" name="user" /> @ <asp:DropDownList id="Domain" runat="server" /></td></tr>
<tr><td>Password</td><td><asp:TextBox id="pass" TextMode="Password" runat="server" /></td></tr>
<tr><td>Password again</td><td><asp:TextBox id="pass2" TextMode="Password" runat="server" /></td></tr>
<tr><td>Name</td><td><asp:TextBox id="username" runat="server" /></td></tr>
<tr><td>Gender</td><td><select name="sex"><option value="0"></option><option value="1">M</option><option value="2">F</option></select></td></tr>
<tr><td>Phone</td><td><asp:TextBox id="tel" runat="server" /></td></tr>
<tr><td>Other e-mail</td><td><input type="text" name="email" /></td></tr>
<tr><td>Verify code</td><td><input type="text" name="VerifyCode" /> <img src="../VerifyCode.aspx?t=reg" alt="" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /></td></tr>
</table>
</form>
