<%@ Page Language="C#" Inherits="BelriZo.Inbox" %>
<form id="frm" method="post" runat="server">
<input type="hidden" name="act" value="" />
<script type="text/javascript">
function field(n) { return document.getElementsByName(n)[0].value; }
function CCA(c) { c.parentNode.parentNode.style.fontWeight = c.checked ? 'bold' : ''; }
function sendTo(name, addr) { location = 'compose.aspx?act=new&headerto=' + encodeURIComponent(name != '' ? name + ' <' + addr + '>' : addr); }
function postAct(a) {
  var f = document.forms['frm'], n = 0;
  for (var i = 0; i < f.elements.length; i++) if (f.elements[i].name == 'id' && f.elements[i].checked) n++;
  if (a != 'empty' && n == 0) { alert(field('_alert_1')); return false; }
  if (a == 'move' && f.elements['toFolder'].value == '') { alert(field('_alert_2')); return false; }
  if (a == 'kill' && !confirm(field('_KILL_MAILS_CONFIRM'))) return false;
  if (a == 'empty' && !confirm(field('_EMPTY_FOLDER_CONFIRM'))) return false;
  f.elements['act'].value = a;
  if (a != 'move') f.submit();
  return true;
}
</script>
<table width="100%"><tr>
<td><b><asp:Label id="lblForldName" runat="server" /></b> <asp:Label id="lblCnt" runat="server" /></td>
<td align="right"><a id="A1" href="javascript:postAct('del');" runat="server"></a> | <a id="A2" href="javascript:postAct('kill');" runat="server"></a> | <a id="A3" href="javascript:postAct('empty');" runat="server"></a> |
<asp:Label id="lblMoveTo" runat="server" /> <asp:DropDownList id="toFolder" runat="server" /> <asp:Button id="btnMove" OnClientClick="return postAct('move');" runat="server" /></td>
</tr></table>
<table width="100%">
<tr><th></th><th></th><th></th>
<th><a href="inbox.aspx?folder=<%= _Folder %>&orderby=from_name&sort=<%= _OrderBy %>&order=<%= _Order %>">From / To</a></th>
<th><a href="inbox.aspx?folder=<%= _Folder %>&orderby=title&sort=<%= _OrderBy %>&order=<%= _Order %>">Subject</a></th>
<th><a href="inbox.aspx?folder=<%= _Folder %>&orderby=create_date&sort=<%= _OrderBy %>&order=<%= _Order %>">Date</a></th>
<th><a href="inbox.aspx?folder=<%= _Folder %>&orderby=size&sort=<%= _OrderBy %>&order=<%= _Order %>">Size</a></th></tr>
<asp:Literal id="ltrMail" runat="server" />
</table>
<p><%= iBegin %> - <%= iEnd %> / <%= _RecordCount %> &nbsp;
<a href="inbox.aspx?folder=<%= _Folder %>&page=<%= _Page - 1 %>&orderby=<%= Server.UrlEncode(Request["orderby"]) %>&sort=<%= Server.UrlEncode(Request["sort"]) %>&order=<%= Server.UrlEncode(Request["order"]) %>">&lt;</a>
<%= _Page %> / <%= _PageCount %>
<a href="inbox.aspx?folder=<%= _Folder %>&page=<%= _Page + 1 %>&orderby=<%= Server.UrlEncode(Request["orderby"]) %>&sort=<%= Server.UrlEncode(Request["sort"]) %>&order=<%= Server.UrlEncode(Request["order"]) %>">&gt;</a></p>
</form>
