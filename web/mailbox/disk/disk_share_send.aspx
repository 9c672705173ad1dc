<%@ Page Language="C#" Inherits="BelriZo.Disk_Share_Send" %>
<form id="Form1" runat="server"></form>
