<%@ Page Language="C#" Inherits="BelriZo.mailbox_Address" %>
<form id="Form1" method="post" runat="server">
<p><asp:HyperLink id="lnkGuide" NavigateUrl="Address_Guide.aspx" runat="server" /> <asp:HyperLink id="lnkGroup" NavigateUrl="Address_group.aspx" runat="server" /></p>
<table class="form">
<tr><td>Name</td><td>Email</td><td>Mobile</td><td>Office tel</td><td>Home tel</td><td>MSN</td><td>QQ</td><td>Remark</td></tr>
<asp:Literal id="ltrAddress" runat="server" />
</table>
</form>
