<%@ Page Language="C#" Inherits="BelriZo.Top1" %>
<form id="Form1" runat="server">
<span class="title">Webmail</span> &nbsp;
<a href="compose.aspx?act=new" target="main">Compose</a> |
<a href="folder.aspx" target="main">Folders</a> |
<a href="Address.aspx" target="main">Address book</a> |
<a href="Search.aspx" target="main">Search</a> |
<a href="setup.aspx" target="main">Settings</a> |
<a href="help.aspx" target="main">Help</a> |
<a href="disk/index.aspx" target="_top">Disk</a> |
<a href="../login.aspx?act=logout" target="_top">Log out</a>
</form>
