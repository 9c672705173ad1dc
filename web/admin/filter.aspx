<%@ Page Language="C#" Inherits="BelriZo.filter3" %>
<form id="Form1" runat="server">
<input type="hidden" name="act" id="act" value="" /><input type="hidden" name="id" id="ruleid" value="" />
<script type="text/javascript">
function post(id, act) {
  if (act == "del" && !confirm(document.getElementsByName("_DEL_CONFIRM")[0].value)) return;
  document.getElementById("act").value = act;
  document.getElementById("ruleid").value = id;
  document.forms[0].submit();
}
function edit(id) {
  location.href = (document.getElementById("chkInbound").checked ? "Filter_edit.aspx" : "Filter_edit2.aspx") + "?id=" + id;
}
</script>
<p class="title"><asp:Label id="lblTitle" runat="server" /><asp:CheckBox id="chkInbound" style="display:none" runat="server" /></p>
<p><asp:Label id="lblIntro" runat="server" /></p>
<p><asp:Button id="btnNew" runat="server" /> <asp:Button id="btnReturn" OnClientClick="location.href='main.aspx';return false;" runat="server" /></p>
<table class="form" border="1" cellspacing="0">
<tr><th><asp:Label id="lblName" runat="server" /></th><th><asp:Label id="lblCondition" runat="server" /></th><th><asp:Label id="lblAction" runat="server" /></th><th><asp:Label id="lblEnabled" runat="server" /></th><th><asp:Label id="lblContinue" runat="server" /></th><th></th></tr>
<asp:Literal id="ltrRules" runat="server" />
</table>
</form>
