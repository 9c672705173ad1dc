<%@ Page Language="C#" Inherits="BelriZo.mailbox_Address_Guide" %>
<form id="form1" method="post" enctype="multipart/form-data" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<table class="form">
<tr><td><input type="file" id="file1" runat="server" /> <asp:CheckBox id="chkOverwrite" runat="server" /> <asp:Button id="btnImport" runat="server" /></td></tr>
<tr><td><asp:Button id="btnExport" runat="server" /></td></tr>
</table>
</form>
