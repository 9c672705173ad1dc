<%@ Page Language="C#" Inherits="BelriZo.Setup" %>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<table class="form">
<tr><td><a id="A1" href="user_info.aspx" runat="server"></a></td><td><asp:Label id="Label1" runat="server" /></td></tr>
<tr><td><a id="A2" href="filter.aspx" runat="server"></a></td><td><asp:Label id="Label2" runat="server" /></td></tr>
<tr><td><a id="A3" href="User_Sign_List.aspx" runat="server"></a></td><td><asp:Label id="Label3" runat="server" /></td></tr>
<tr><td><a id="A4" runat="server"></a></td><td><asp:Label id="Label4" runat="server" /></td></tr>
<tr><td><a id="A5" href="UserOption.aspx" runat="server"></a></td><td><asp:Label id="Label5" runat="server" /></td></tr>
<tr><td><a id="A6" runat="server"></a></td><td><asp:Label id="Label6" runat="server" /></td></tr>
<tr><td><a id="A7" href="AutoReply.aspx" runat="server"></a></td><td><asp:Label id="Label7" runat="server" /></td></tr>
<tr><td><a id="A8" runat="server"></a></td><td><asp:Label id="Label8" runat="server" /></td></tr>
</table>
</form>
