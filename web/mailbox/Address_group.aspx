<%@ Page Language="C#" Inherits="BelriZo.mailbox_Address_group" %>
<form id="form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<table class="form">
<tr><td><asp:TextBox id="txtGroupName1" runat="server" /> <asp:Button id="btnNew" runat="server" /></td></tr>
<tr><td><asp:ListBox id="ListBox1" Rows="10" AutoPostBack="true" runat="server" /></td></tr>
<tr><td><asp:Label id="lblGroupID" Visible="false" runat="server" /><asp:TextBox id="txtGroupName2" runat="server" /> <asp:Button id="btnModify" runat="server" /> <asp:Button id="btnDelete" runat="server" /></td></tr>
<tr><td><asp:Button id="btnReturn" OnClientClick="location='Address.aspx';return false;" runat="server" /></td></tr>
</table>
</form>
