<%@ Page Language="C#" Inherits="BelriZo.auto_reply" %>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<p><asp:Label id="lblIntro" runat="server" /></p>
<table class="form">
<tr><td><asp:Label id="lblAutoReply" runat="server" /></td><td><asp:RadioButton id="optEnabled" GroupName="reply" runat="server" /> <asp:RadioButton id="optDisabled" GroupName="reply" runat="server" /></td></tr>
<tr><td><asp:Label id="lblReplyText" runat="server" /></td><td><asp:TextBox id="txtReply" TextMode="MultiLine" Rows="8" Columns="60" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <asp:Button id="btnCancel" OnClientClick="location='setup.aspx';return false;" runat="server" /></td></tr>
</table>
</form>
