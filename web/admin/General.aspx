<%@ Page Language="C#" Inherits="BelriZo.admin_General" %>
<form id="form1" runat="server">
<table class="form">
<tr><td colspan="4" class="title"><asp:Label id="lblTitle1" runat="server" /></td></tr>
<tr><td><asp:Label id="lblSmtp" runat="server" /></td><td><asp:Label id="lblSmtpState" runat="server" /></td><td><asp:Button id="btnSMTP" runat="server" /></td><td><asp:CheckBox id="optSmtp" AutoPostBack="true" runat="server" /></td></tr>
<tr><td><asp:Label id="lblPop3" runat="server" /></td><td><asp:Label id="lblPop3State" runat="server" /></td><td><asp:Button id="btnPop3" runat="server" /></td><td><asp:CheckBox id="optPop3" AutoPostBack="true" runat="server" /></td></tr>
<tr><td colspan="4"><asp:Button id="btnRefresh" runat="server" /></td></tr>
<tr><td colspan="4"><asp:Button id="btnSetUserUsed" runat="server" /> <asp:Button id="Button2" runat="server" /> <asp:Button id="Button1" Text="简体 &gt; 繁體" runat="server" /></td></tr>
</table>
</form>
