<%@ Page Language="C#" Inherits="BelriZo.domain_del" %>
<form id="Form1" runat="server"></form>
