<%@ Page Language="C#" Inherits="BelriZo.user_list2" %>
<script type="text/javascript">
function MM_jumpMenu(targ, selObj, restore) {
	window[targ].location = selObj.options[selObj.selectedIndex].value;
	if (restore) selObj.selectedIndex = 0;
}
</script>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<asp:Literal id="ltrUsers" runat="server" />
<p><asp:Literal id="ltrPage" runat="server" /></p>
</form>
