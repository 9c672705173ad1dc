<%@ Page Language="C#" Inherits="BelriZo.Disk_Rename" %>
<form id="Form1" runat="server"></form>
