<%@ Page Language="C#" Inherits="BelriZo.index1" %>
<html><head runat="server"><title></title></head>
<frameset rows="60,*"><frame name="top" src="top.aspx" /><frame name="main" src="inbox.aspx" /></frameset>
</html>
