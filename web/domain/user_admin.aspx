<%@ Page Language="C#" Inherits="BelriZo.domain_User_Admin" %>
<form id="form1" method="post" runat="server"></form>
