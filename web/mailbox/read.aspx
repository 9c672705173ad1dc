<%@ Page Language="C#" Inherits="BelriZo.Read" %>
<form id="Form1" method="post" runat="server">
<p><asp:HyperLink id="lnkBack" runat="server">Back</asp:HyperLink> | <asp:HyperLink id="lnkReply" runat="server">Reply</asp:HyperLink> | <asp:HyperLink id="lnkForward" runat="server">Forward</asp:HyperLink> | <asp:HyperLink id="lnkSource" Target="_blank" runat="server">Source</asp:HyperLink></p>
<table class="form" width="100%">
<tr><td width="80">From</td><td><asp:Label id="lblFrom" runat="server" /></td></tr>
<tr><td>To</td><td><asp:Label id="lblTo" runat="server" /></td></tr>
<tr><td>CC</td><td><asp:Label id="lblCc" runat="server" /></td></tr>
<tr><td>Date</td><td><asp:Label id="lblDate" runat="server" /></td></tr>
<tr><td>Subject</td><td><asp:Label id="lblSubject" runat="server" /></td></tr>
<tr><td>Attachments</td><td><asp:Label id="lblAttach" runat="server" /></td></tr>
</table>
<div><asp:Literal id="ltrBody" runat="server" /></div>
</form>
<form name="reply" method="post" action="compose.aspx"><asp:Literal id="ltrReply" runat="server" /></form>
<script type="text/javascript">
function replyTo(act) { var f = document.forms['reply']; f.elements['act'].value = act; if (act == 'forward') f.elements['headerto'].value = ''; f.submit(); }
</script>
