<%@ Page Language="C#" Inherits="BelriZo.Main2" %>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<ul><asp:Literal id="ltrMenu" runat="server" /></ul>
</form>
