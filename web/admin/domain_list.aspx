<%@ Page Language="C#" Inherits="BelriZo.Domains" %>
<%@ Register TagPrefix="uc" TagName="UGrid" Src="~/U_DataGrid.ascx" %>
<form id="Form1" runat="server">
<script type="text/javascript">
function delDomain() {
	return confirm(document.getElementsByName('_DEL_CONFIRM')[0].value);
}
</script>
<p class="title"><asp:Label id="lblTitle" runat="server" /> <asp:Button id="Button1" runat="server" /></p>
<asp:Panel id="pnlFind" runat="server">
<table class="form">
<asp:Literal id="Literal1" runat="server" />
<tr><td><asp:Label id="lblOrderBy" runat="server" /></td><td><asp:DropDownList id="cboOrder" runat="server" CssClass="SmallSelect" /> <asp:CheckBox id="chkDesc" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="btnFind" runat="server" /></td></tr>
</table>
</asp:Panel>
<uc:UGrid id="DataGrid1" runat="server" />
</form>
