<%@ Page Language="C#" Inherits="BelriZo.user_del" %>
<form id="Form1" method="post" runat="server"></form>
