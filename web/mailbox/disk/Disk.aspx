<%@ Page Language="C#" Inherits="BelriZo.Top3" %>
<html><head><title></title></head>
<body><form id="Form1" runat="server"></form></body>
</html>
