<%@ Page Language="C#" Inherits="BelriZo.Top2" %>
<form id="Form1" method="post" runat="server">
<span class="title"><asp:Label id="lblTitle" runat="server" /></span>
</form>
