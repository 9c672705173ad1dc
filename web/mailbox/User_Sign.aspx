<%@ Page Language="C#" Inherits="BelriZo.User_Sign" %>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<table class="form">
<tr><td><asp:Label id="lblName" runat="server" /></td><td><asp:TextBox id="txtSignName" runat="server" /> <asp:CheckBox id="chkDefault" runat="server" /><asp:Label id="lblID" Visible="false" runat="server" /></td></tr>
<tr><td><asp:Label id="lblContent" runat="server" /></td><td><asp:TextBox id="txtSignature" TextMode="MultiLine" Rows="8" Columns="60" runat="server" /></td></tr>
<tr><td></td><td><asp:Label id="lblRemark" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="btnOk" runat="server" /> <asp:Button id="btnCancel" OnClientClick="location='User_Sign_List.aspx';return false;" runat="server" /></td></tr>
</table>
</form>
