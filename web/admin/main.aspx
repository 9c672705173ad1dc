<%@ Page Language="C#" Inherits="BelriZo.Main" %>
<form id="Form1" runat="server"></form>
