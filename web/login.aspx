<%@ Page Language="C#" Inherits="BelriZo.Login" %>
<form id="Form1" method="post" runat="server">
<input type="hidden" name="act" id="act" value="" />
<table class="form" align="center">
<tr><td colspan="2" class="title"><asp:Label id="lblLogin" runat="server" /></td></tr>
<tr><td><asp:Label id="lblUsername" runat="server" /></td><td><asp:TextBox id="txtUser" runat="server" /></td></tr>
<tr><td><asp:Label id="lblPassword" runat="server" /></td><td><asp:TextBox id="txtPass" TextMode="Password" runat="server" /></td></tr>
<tr><td></td><td><asp:DropDownList id="cboUserType" runat="server" /></td></tr>
</table>
<asp:Panel id="Panel1" runat="server">
<table class="form" align="center">
<tr><td><asp:Label id="lblVerifyCode" runat="server" /></td><td><asp:TextBox id="txtVerifyCode" runat="server" /> <img src="VerifyCode.aspx" alt="" /></td></tr>
</table>
</asp:Panel>
<table class="form" align="center">
<tr><td></td><td><asp:CheckBox id="chkSave" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <a id="A1" href="mailbox/register.aspx" runat="server"></a></td></tr>
<tr><td></td><td><select name="langv" id="langv" onchange="document.getElementById('act').value='changelang';this.form.submit();">
<option value="0">简体中文</option><option value="1">繁體中文</option><option value="2">English</option>
</select></td></tr>
</table>
<script type="text/javascript">document.getElementById('langv').value = document.getElementsByName('_LANG')[0].value;</script>
</form>
