<%@ Page Language="C#" Inherits="BelriZo.Disk_Folder_Browser" %>
<%@ Register TagPrefix="iewc" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<form id="Form1" runat="server">
<iewc:TreeView id="tvFolder" runat="server" />
<p><asp:Label id="lblTo" runat="server" /></p>
<p><asp:Button id="btnOk" runat="server" OnClientClick="return ok();" /> <asp:Button id="btnCancel" runat="server" OnClientClick="window.close();return false;" /></p>
<script type="text/javascript">
var chosen = '';
function selectPath(p) { chosen = p; document.getElementById('lblTo').innerText = p; }
function ok() {
  if (window.opener && !window.opener.closed && window.opener.folderChosen(chosen)) window.close();
  return false;
}
</script>
</form>
