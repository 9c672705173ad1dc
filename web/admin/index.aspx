<%@ Page Language="C#" Inherits="BelriZo.Index" %>
<html><head runat="server"><title></title></head>
<frameset cols="180,*"><frame name="left" src="left.aspx" /><frame name="main" src="main.aspx" /></frameset>
</html>
