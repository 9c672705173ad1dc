<%@ Page Language="C#" Inherits="BelriZo.Migrated_Folder" %>
<form id="Form1" method="get" action="Folder_X.aspx">
<input type="hidden" name="act" value="new" />
<input type="hidden" name="folder" value="" />
<script type="text/javascript">
function go(act, id) { var f = document.forms['Form1']; f.elements['act'].value = act; f.elements['folder'].value = id; f.submit(); }
function postClear(id) {
  if (!confirm('Empty this folder?')) return;
  var f = document.forms['Form1']; f.method = 'post'; f.action = 'inbox.aspx?folder=' + id; go('empty', id);
}
function renameFdr(id) {
  var n = prompt('New name', ''); if (n == null) return;
  document.forms['Form1'].elements['fname'].value = n; go('rename', id);
}
function postDel(id) { if (confirm('Delete this folder and its mail?')) go('del', id); }
</script>
<table width="100%" class="form">
<tr><th>Folder</th><th>New</th><th>Total</th><th>Size</th><th>%</th><th colspan="3"></th></tr>
<%= _Folders %>
<tr align="center"><td>Total</td><td><%= nTotalNewMail %></td><td><%= nTotalMailCnt %></td><td><%= _TotalUsedText %></td><td colspan="4"></td></tr>
</table>
<p>Used <%= _TotalUsedText %> of <%= _SizeText %> <progress value="<%= nTotalUsed %>" max="<%= _BoxSize %>"></progress></p>
<p><input type="text" name="fname" /> <input type="submit" value="New folder" /></p>
</form>
