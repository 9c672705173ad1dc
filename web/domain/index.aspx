<%@ Page Language="C#" Inherits="BelriZo.Index3" %>
<html><head><title></title></head>
<frameset rows="60,*"><frame name="top" src="top.aspx" /><frame name="main" src="main.aspx" /></frameset>
</html>
