<%@ Page Language="C#" Inherits="BelriZo.User_Edit" %>
<script type="text/javascript">
function postDel() {
	if (confirm(document.getElementsByName('_DEL_CONFIRM')[0].value)) location = 'user_del.aspx?user=' + encodeURIComponent(document.getElementById('txtUser').value);
}
</script>
<form id="Form1" method="post" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="Label1" runat="server" /></td></tr>
<tr><td><asp:Label id="lblUsername" runat="server" /></td><td><asp:TextBox id="txtUser" runat="server" /> <asp:Label id="lblUsernameC" runat="server" /></td></tr>
<tr><td><asp:Label id="lblPassword" runat="server" /></td><td><asp:TextBox id="txtPass" runat="server" /> <asp:Label id="lblPassC" runat="server" /></td></tr>
<tr><td><asp:Label id="lblName" runat="server" /></td><td><asp:TextBox id="txtUsername" runat="server" /></td></tr>
<tr><td><asp:Label id="lblDept" runat="server" /></td><td><asp:TextBox id="txtDept" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMailboxSize" runat="server" /></td><td><asp:TextBox id="txtSize" runat="server" Columns="8" /> <asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="txtSize" Type="Double" MinimumValue="-1" MaximumValue="100000000" Display="Dynamic" />
<asp:Label id="lblInvalidSize" runat="server" /> <asp:Label id="lblDomainSize" runat="server" /></td></tr>
<tr><td><asp:Label id="lblNetDiskSize" runat="server" /></td><td><asp:TextBox id="txtDiskSize" runat="server" Columns="8" /> MB <asp:RangeValidator id="Rangevalidator2" runat="server" ControlToValidate="txtDiskSize" Type="Double" MinimumValue="-1" MaximumValue="100000000" Display="Dynamic" /></td></tr>
<asp:Panel id="Panel1" runat="server"><tr><td></td><td><asp:TextBox id="txtPath" runat="server" Columns="40" /></td></tr></asp:Panel>
<tr><td><asp:Label id="lblExpireDate" runat="server" /></td><td><asp:TextBox id="txtOutDate" runat="server" /> <asp:Label id="lblExpireDateC" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMaxFilterCnt" runat="server" /></td><td><asp:TextBox id="txtMaxRules" runat="server" Columns="8" /></td></tr>
<tr><td><asp:Label id="lblMaxAddressCnt" runat="server" /></td><td><asp:TextBox id="txtMaxAddresses" runat="server" Columns="8" /></td></tr>
<tr><td><asp:Label id="lblMaxMessages" runat="server" /></td><td><asp:TextBox id="txtMaxMessages" runat="server" Columns="8" /></td></tr>
<tr><td><asp:Label id="lblForward" runat="server" /></td><td><asp:TextBox id="txtForward" runat="server" Columns="40" /> <asp:CheckBox id="chkForwardEnabled" runat="server" /> <asp:CheckBox id="chkSaveForward" runat="server" /></td></tr>
<tr><td><asp:Label id="lblAutoReply" runat="server" /></td><td><asp:CheckBox id="chkAutoReplyEnabled" runat="server" /><br /><asp:TextBox id="txtAutoReply" runat="server" TextMode="MultiLine" Rows="4" Columns="50" /></td></tr>
<tr><td><asp:Label id="lblEnabled" runat="server" /></td><td><asp:CheckBox id="chkEnabled" runat="server" Checked="True" /></td></tr>
<tr><td><asp:Label id="lblLimit" runat="server" /></td><td><asp:CheckBox id="chkSendLimit" runat="server" /> <asp:CheckBox id="chkReceiveLimit" runat="server" /></td></tr>
<tr><td><asp:Label id="lblRights" runat="server" /></td><td><asp:CheckBox id="chkWebLogin" runat="server" Checked="True" /> <asp:CheckBox id="chkChangePass" runat="server" Checked="True" /> <asp:CheckBox id="chkEnableSetForward" runat="server" Checked="True" /></td></tr>
<tr><td><asp:CheckBox id="chkNew" runat="server" Checked="True" Visible="False" /></td><td><asp:Button id="Button1" runat="server" /> <asp:Literal id="ltrDelete" runat="server" /> <asp:Button id="btnLimitList" runat="server" Visible="False" CausesValidation="False" /></td></tr>
</table>
</form>
