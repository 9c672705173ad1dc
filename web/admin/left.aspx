<%@ Page Language="C#" Inherits="BelriZo.admin_Left" %>
<form id="Form2" runat="server">
<table class="form">
<tr><td><a id="A13" href="General.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a id="A1" href="Config.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a id="A11" href="domain_edit.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a id="A2" href="domain_list.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a id="A3" href="filter.aspx?inbound=1" target="main" runat="server"></a></td></tr>
<tr><td><a id="A12" href="filter.aspx?inbound=0" target="main" runat="server"></a></td></tr>
<tr><td><a id="A4" runat="server"></a></td></tr>
<tr><td><a id="A5" runat="server"></a></td></tr>
<tr><td><a id="A6" href="queue.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a id="A7" href="message.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a href="log.aspx" target="main">Log</a></td></tr>
<tr><td><a id="A9" href="Password.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a id="A8" href="Feedback.aspx" target="main" runat="server"></a></td></tr>
<tr><td><a id="A10" href="../login.aspx?act=logout" target="_top" runat="server"></a></td></tr>
</table>
</form>
