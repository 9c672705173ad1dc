<%@ Page Language="C#" Inherits="BelriZo.Domain_Admin" %>
<form id="Form1" runat="server"></form>
