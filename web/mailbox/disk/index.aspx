<%@ Page Language="C#" Inherits="BelriZo.Index6" %>
<html><head><title></title></head>
<frameset rows="30,*"><frame name="top" src="Disk.aspx" scrolling="no" />
<frameset cols="220,*"><frame name="disk_folder" src="disk_folder.aspx" /><frame name="disk_main" src="disk_main.aspx" /></frameset>
</frameset>
</html>
