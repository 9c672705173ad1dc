<%@ Page Language="C#" Inherits="BelriZo.Filter2" %>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<table class="form"><asp:Literal id="ltrRules" runat="server" /></table>
</form>
