<%@ Page Language="C#" Inherits="BelriZo.Disk_Share_Down" %>
<html><head><title></title></head>
<body><form id="Form1" runat="server"></form></body>
</html>
