<%@ Page Language="C#" Inherits="BelriZo.User_List" %>
<%@ Register TagPrefix="uc" TagName="UGrid" Src="~/U_DataGrid.ascx" %>
<script type="text/javascript">
function delUser(user) {
	if (confirm(document.getElementsByName('_DEL_CONFIRM')[0].value)) location = 'user_del.aspx?user=' + encodeURIComponent(user);
	return false;
}
</script>
<form id="Form1" method="post" runat="server">
<asp:Button id="Button2" runat="server" />
<asp:Panel id="pnlFind" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblQuery" runat="server" /></td></tr>
<asp:Literal id="Literal1" runat="server" />
<tr><td><asp:Label id="lblOrderBy" runat="server" /></td><td><asp:DropDownList id="cboOrder" runat="server" CssClass="SmallSelect" /> <asp:CheckBox id="chkDesc" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="btnFind" runat="server" /></td></tr>
</table>
</asp:Panel>
<uc:UGrid id="DataGrid1" runat="server" />
</form>
