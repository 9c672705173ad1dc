<%@ Page Language="C#" Inherits="BelriZo.mailbox_User_Sign_List" %>
<form id="Form1" method="post" runat="server">
<p><asp:HyperLink id="lnkNew" NavigateUrl="User_Sign.aspx" runat="server" /></p>
<table class="form"><asp:Literal id="ltrSigns" runat="server" /></table>
</form>
