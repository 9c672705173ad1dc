<%@ Page Language="C#" Inherits="BelriZo.Disk_main" %>
<form id="Form1" method="post" runat="server">
<input type="hidden" name="act" id="act" value="" />
<input type="hidden" name="newfolder" id="newfolder" value="" />
<input type="hidden" name="oldfolder" id="oldfolder" value="" />
<input type="hidden" name="newfile" id="newfile" value="" />
<input type="hidden" name="oldfile" id="oldfile" value="" />
<input type="hidden" name="targetpath" id="targetpath" value="" />
<input type="hidden" name="path" id="path" value="" />
<p>
<a id="A1" href="#" onclick="upload();return false;" runat="server"></a> |
<a id="A2" href="#" onclick="ask(val('_NEW_TEXT_FILE'), '', 'newfile', '');return false;" runat="server"></a> |
<a id="A3" href="#" onclick="ask(val('_NEW_FOLDER'), '', 'newfolder', '');return false;" runat="server"></a> |
<a id="A4" href="#" onclick="delSel();return false;" runat="server"></a> |
<a id="A5" href="#" onclick="pick('copy');return false;" runat="server"></a> |
<a id="A6" href="#" onclick="pick('move');return false;" runat="server"></a> |
<a id="A7" href="#" onclick="go(val('path'));return false;" runat="server"></a>
<asp:Panel id="panel1" runat="server" style="display:inline"> | <a id="A8" href="#" onclick="up();return false;" runat="server"></a></asp:Panel>
</p>
<p><asp:Label id="lblCurFolder" runat="server" />: <asp:Label id="lblCurPath" runat="server" /></p>
<div id="dlg" style="display:none"><span id="dlgTitle"></span> <input type="text" id="dlgText" />
<input type="button" id="dlgOk" onclick="dlgOk()" /> <input type="button" id="dlgCancel" onclick="document.getElementById('dlg').style.display='none'" /></div>
<table width="100%">
<tr><th><input type="checkbox" name="chkall" onclick="CCA(this)" /></th><th></th><th><asp:Label id="lblName" runat="server" /></th><th><asp:Label id="lblSize" runat="server" /></th><th><asp:Label id="lblType" runat="server" /></th><th><asp:Label id="lblModifyDate" runat="server" /></th><th></th></tr>
<asp:Literal id="ltrFolder" runat="server" />
</table>
<script type="text/javascript">
if (!document.Form1) document.Form1 = document.getElementById('Form1');
function val(id) { return document.getElementById(id).value; }
function setv(id, v) { document.getElementById(id).value = v; }
function post(a) { setv('act', a); document.getElementById('Form1').submit(); }
function go(p) { location = 'disk_main.aspx?path=' + encodeURIComponent(p); }
function up() { var p = val('path'); go(p.substring(0, p.lastIndexOf('\\')) || '\\'); }
function upload() { location = 'disk_upload.aspx?path=' + encodeURIComponent(val('path')); }
function boxes() { return document.querySelectorAll('input[name=folder],input[name=file]'); }
function anyChecked() { var b = boxes(); for (var i = 0; i < b.length; i++) if (b[i].checked) return true; return false; }
function CCA(c) {
  var b = boxes(), all = b.length > 0;
  for (var i = 0; i < b.length; i++) { if (c.name == 'chkall') b[i].checked = c.checked; all = all && b[i].checked; }
  document.getElementsByName('chkall')[0].checked = all;
}
var dlgAct, dlgOld, pickAct;
function ask(title, value, a, old) {
  dlgAct = a; dlgOld = old;
  document.getElementById('dlgTitle').innerText = title;
  setv('dlgOk', val('_SUBMIT')); setv('dlgCancel', val('_CANCEL')); setv('dlgText', value);
  document.getElementById('dlg').style.display = '';
  document.getElementById('dlgText').focus();
}
function dlgOk() {
  var n = val('dlgText');
  if (n == '') { alert(val('_ALERT_3')); return; }
  if (/["\/\\?:*|<>]/.test(n)) { alert(val('_ALERT_4')); return; }
  if (dlgAct == 'rnfile') { setv('newfile', n); setv('oldfile', dlgOld); } else { setv('newfolder', n); setv('oldfolder', dlgOld); }
  post(dlgAct);
}
function rename2(t, n) {
  if (window.event) window.event.preventDefault();
  ask(val(t == 'folder' ? '_FOLDER' : '_FILE') + ': ' + n, n, t == 'folder' ? 'rnfolder' : 'rnfile', n);
}
function del2(t, n) {
  if (window.event) window.event.preventDefault();
  if (!confirm(val('_DEL_CONFIRM'))) return;
  var b = boxes();
  for (var i = 0; i < b.length; i++) b[i].checked = (b[i].name == t && b[i].value == n.replace(/,/g, '|'));
  post('del');
}
function delSel() { if (!anyChecked()) alert(val('_ALERT_1')); else if (confirm(val('_DEL_CONFIRM'))) post('del'); }
function share(p) { if (window.event) window.event.preventDefault(); location = 'Disk_Down.aspx?act=share&file=' + p; }
function pick(a) {
  if (!anyChecked()) { alert(val(a == 'copy' ? '_SEL_COPY_FILES' : '_SEL_MOVE_FILES')); return; }
  pickAct = a;
  window.open('Disk_Folder_Browser.aspx', 'folders', 'width=320,height=420,scrollbars=yes');
}
function folderChosen(p) {
  if (!p) { alert(val('_ALERT_5')); return false; }
  var norm = function (s) { return s.replace(/\\+/g, '\\').replace(/\\$/, ''); };
  if (norm(p) == norm(val('path'))) { alert(val('_ALERT_7')); return false; }
  setv('targetpath', p); post(pickAct); return true;
}
</script>
<asp:Literal id="ltrWriter" runat="server" />
</form>
