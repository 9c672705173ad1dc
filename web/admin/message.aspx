<%@ Page Language="C#" Inherits="BelriZo.Message2" %>
<form id="Form1" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" /></td></tr>
<tr><td><asp:Label id="lblFromName" runat="server" /></td><td><asp:TextBox id="txtFromname" Width="300" runat="server" /></td></tr>
<tr><td><asp:Label id="lblReplyEmail" runat="server" /></td><td><asp:TextBox id="txtReply" Width="300" runat="server" /></td></tr>
<tr><td><asp:Label id="lblSubject" runat="server" /> *</td><td><asp:TextBox id="txtSubject" Width="300" runat="server" /></td></tr>
<tr><td valign="top"><asp:Label id="lblContent" runat="server" /> *</td><td><asp:TextBox id="txtBody" TextMode="MultiLine" Rows="12" Columns="70" runat="server" /><br /><asp:CheckBox id="chkHtml" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /></td></tr>
</table>
</form>
