<%@ Page Language="C#" Inherits="BelriZo.domain_edit" %>
<form id="Form1" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="Label1" runat="server" /></td></tr>
<tr><td><asp:Label id="lblDomainName" runat="server" /></td><td><asp:TextBox id="txtDomain" runat="server" /><asp:CheckBox id="chkNew" Checked="true" style="display:none" runat="server" /></td></tr>
<tr><td><asp:Label id="lblPassword" runat="server" /></td><td><asp:TextBox id="txtPass" runat="server" /></td></tr>
<tr><td><asp:Label id="lblSize" runat="server" /> (MB)</td><td><asp:TextBox id="txtSize" Text="-1" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMaxUsers" runat="server" /></td><td><asp:TextBox id="txtUserCount" Text="-1" runat="server" /></td></tr>
<tr><td><asp:Label id="lblExpireDate" runat="server" /></td><td><asp:TextBox id="txtOutDate" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMaxLeaveDays" runat="server" /></td><td><asp:TextBox id="txtMaxLeaveDay" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMaxRules" runat="server" /></td><td><asp:TextBox id="txtMaxRules" runat="server" /></td></tr>
<tr><td><asp:Label id="lblUserMaxRules" runat="server" /></td><td><asp:TextBox id="txtUserMaxRules" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMaxAddresses" runat="server" /></td><td><asp:TextBox id="txtMaxAddresses" runat="server" /></td></tr>
<tr><td><asp:Label id="lblUserMaxAddresses" runat="server" /></td><td><asp:TextBox id="txtUserMaxAddresses" runat="server" /></td></tr>
<tr><td><asp:Label id="lblEnabled" runat="server" /></td><td><asp:CheckBox id="chkEnabled" Checked="true" runat="server" /></td></tr>
<tr><td><asp:Label id="lblOptions" runat="server" /></td><td><asp:CheckBox id="chkSendLimit" Text="Send limit" runat="server" /> <asp:CheckBox id="chkReceiveLimit" Text="Receive limit" runat="server" /> <asp:CheckBox id="chkECPass" Checked="true" runat="server" /> <asp:CheckBox id="chkShowCList" Checked="true" runat="server" /> <asp:CheckBox id="chkRegEnable" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMd5Pass" runat="server" /></td><td><asp:TextBox id="txtMd5Key" runat="server" /></td></tr>
<tr><td><asp:Label id="lblComName" runat="server" /></td><td><asp:TextBox id="txtComName" runat="server" /></td></tr>
<tr><td><asp:Label id="lblComAddr" runat="server" /></td><td><asp:TextBox id="txtComAddress" runat="server" /></td></tr>
<tr><td><asp:Label id="lblTel" runat="server" /></td><td><asp:TextBox id="txtComTelephone" runat="server" /></td></tr>
<tr><td><asp:Label id="lblEmail" runat="server" /></td><td><asp:TextBox id="txtComEmail" runat="server" /></td></tr>
<tr><td><asp:Label id="lblContact" runat="server" /></td><td><asp:TextBox id="txtComLinkMan" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <asp:Button id="btnShare" Visible="false" runat="server" /> <asp:Button id="btnLimitList" Visible="false" runat="server" /> <asp:Button id="btnDelete" Visible="false" OnClientClick="return confirm(document.getElementsByName('_DEL_CONFIRM')[0].value);" runat="server" /></td></tr>
</table>
</form>
