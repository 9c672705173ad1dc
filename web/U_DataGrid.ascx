<%@ Control Language="C#" Inherits="BelriZo.UGrid" %>
<asp:DataGrid id="DataGrid1" runat="server" AllowPaging="True" AutoGenerateColumns="False" Width="100%" CellPadding="3" CssClass="grid">
<HeaderStyle CssClass="TableHead" />
<ItemStyle CssClass="TableLine1" />
<AlternatingItemStyle CssClass="TableLine2" />
<PagerStyle Visible="False" />
</asp:DataGrid>
<table width="100%"><tr>
<td><asp:Label id="lblPageInfo" runat="server" /></td>
<td align="right"><asp:LinkButton id="LBtnFirst" runat="server" /> <asp:LinkButton id="LBtnPrev" runat="server" /> <asp:LinkButton id="LBtnNext" runat="server" /> <asp:LinkButton id="LBtnLast" runat="server" />
<asp:TextBox id="txtGo" runat="server" Columns="3" CssClass="SmallInput" /> <asp:Button id="btnGO" runat="server" Text="GO" /> <asp:Button id="Button1" runat="server" Text="Excel" /></td>
</tr></table>
