<%@ Page Language="C#" Inherits="BelriZo.Mail_Source" %>
<form id="Form1" runat="server"></form>
