<%@ Page Language="C#" Inherits="BelriZo.Disk_Folder" %>
<%@ Register TagPrefix="iewc" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<form id="Form1" runat="server">
<p><asp:Label id="lblIntro" runat="server" /></p>
<p><asp:Label id="lblFigure" runat="server" /></p>
<iewc:TreeView id="tvFolder" runat="server" />
<asp:Label id="lblTo" runat="server" />
</form>
