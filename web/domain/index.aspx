<%@ Page Language="C#" Inherits="BelriZo.Index3" %>
<html><head><title></title></head>
<frameset rows="60,*"><frame name="top" src="top.aspx" />
<frameset cols="180,*"><frame name="menu" src="main.aspx" /><frame name="main" src="User_List.aspx" /></frameset></frameset>
</html>
