<%@ Page Language="C#" Inherits="BelriZo.Queue" %>
<%@ Register TagPrefix="uc" TagName="UGrid" Src="~/U_DataGrid.ascx" %>
<form id="Form1" runat="server">
<uc:UGrid id="Grid1" runat="server" />
</form>
