<%@ Page Language="C#" Inherits="BelriZo.Log" %>
<html><head><title>Log</title><link rel="stylesheet" type="text/css" href="../css/1/style.css" /></head>
<body>
<form id="form1" runat="server">
<input type="text" name="date" size="10" title="yyyy-mm-dd" />
<select name="class"><option value="0">SMTP</option><option value="1">POP3</option><option value="3">IMAP</option><option value="2">EX</option></select>
<select name="type"><option value="1">APP</option><option value="2">ERR</option><option value="3">OK</option><option value="4">FAILED</option></select>
<input type="submit" value="OK" />
</form>
</body></html>
