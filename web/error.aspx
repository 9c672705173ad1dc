<%@ Page Language="C#" Inherits="BelriZo.ErrorPage" %>
<form id="Form1" runat="server">
<p><asp:Label id="lblMessage" runat="server" /></p>
<p><asp:HyperLink id="lnkNext" runat="server" /></p>
</form>
