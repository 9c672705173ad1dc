<%@ Page Language="C#" Inherits="BelriZo.mailbox_filter" %>
<form id="Form1" method="post" runat="server">
<p><asp:HyperLink id="lnkNew" NavigateUrl="filter_edit.aspx" runat="server" /></p>
<table class="form"><asp:Literal id="ltrRules" runat="server" /></table>
</form>
