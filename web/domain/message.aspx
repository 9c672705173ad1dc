<%@ Page Language="C#" Inherits="BelriZo.Message" %>
<form id="Form1" method="post" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" /></td></tr>
<tr><td><asp:Label id="lblFromName" runat="server" /></td><td><asp:TextBox id="txtFromname" runat="server" Columns="40" /></td></tr>
<tr><td><asp:Label id="lblReplyEmail" runat="server" /></td><td><asp:TextBox id="txtReply" runat="server" Columns="40" /></td></tr>
<tr><td><asp:Label id="lblSubject" runat="server" /> *</td><td><asp:TextBox id="txtSubject" runat="server" Columns="60" /></td></tr>
<tr><td><asp:Label id="lblContent" runat="server" /> *</td><td><asp:TextBox id="txtBody" runat="server" TextMode="MultiLine" Columns="60" Rows="12" /></td></tr>
<tr><td></td><td><asp:CheckBox id="chkHtml" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /></td></tr>
</table>
</form>
