<%@ Page Language="C#" Inherits="BelriZo.index1" %>
<html><head runat="server"><title></title></head>
<frameset rows="60,*"><frame name="top" src="top.aspx" />
<frameset cols="150,*"><frame name="menu" src="menu.htm" /><frame name="main" src="inbox.aspx" /></frameset></frameset>
</html>
