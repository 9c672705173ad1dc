<%@ Page Language="C#" Inherits="BelriZo.Top3" %>
<html><head><title></title><link rel="stylesheet" type="text/css" href="../../css/1/style.css" /></head>
<body><form id="Form1" runat="server"><a href="../index.aspx" target="_top">Webmail</a></form></body>
</html>
