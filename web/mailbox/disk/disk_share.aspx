<%@ Page Language="C#" Inherits="BelriZo.Disk_Share" %>
<form id="Form1" method="post" runat="server">
<input type="hidden" name="guid" id="guid" value="" />
<p><asp:Label id="lblTitle" runat="server" /></p>
<table width="100%">
<tr><th><asp:Label id="lblName" runat="server" /> (<asp:Label id="lblPath" runat="server" />)</th><th></th><th><asp:Label id="lblAct" runat="server" /></th></tr>
<asp:Literal id="ltrFile" runat="server" />
</table>
<script type="text/javascript">
function share(id) { if (window.event) window.event.preventDefault(); location = 'disk_share_send.aspx?id=' + id; }
function del(id) {
  if (window.event) window.event.preventDefault();
  if (!confirm(document.getElementById('_delConfirm').value)) return;
  document.getElementById('guid').value = id;
  document.getElementById('Form1').submit();
}
</script>
</form>
