<%@ Page Language="C#" Inherits="BelriZo.User_Limit" %>
<form id="Form1" method="post" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" /></td></tr>
<tr><td><asp:Label id="lblUser" runat="server" /></td><td><asp:TextBox id="txtUser" runat="server" ReadOnly="True" /></td></tr>
<tr><td><asp:Label id="lblSendLimit" runat="server" /></td><td><asp:CheckBox id="chkSendLimit" runat="server" /></td></tr>
<tr><td><asp:Label id="lblLimitType" runat="server" /></td><td><asp:DropDownList id="cboSendLimitDefault" runat="server" /></td></tr>
<tr><td><asp:Label id="lblSendDomains" runat="server" /></td><td><asp:TextBox id="txtSendLimitList" runat="server" TextMode="MultiLine" Rows="6" Columns="40" /></td></tr>
<tr><td><asp:Label id="lblRecLimit" runat="server" /></td><td><asp:CheckBox id="chkReceiveLimit" runat="server" /></td></tr>
<tr><td><asp:Label id="lblLimitType2" runat="server" /></td><td><asp:DropDownList id="cboReceiveLimitDefault" runat="server" /></td></tr>
<tr><td><asp:Label id="lblRecDomains" runat="server" /></td><td><asp:TextBox id="txtReceiveLimitList" runat="server" TextMode="MultiLine" Rows="6" Columns="40" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /></td></tr>
</table>
</form>
