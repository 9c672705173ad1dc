<%@ Page Language="C#" Inherits="BelriZo.Disk_Down" %>
<form id="Form1" runat="server"></form>
