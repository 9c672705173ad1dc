<%@ Page Language="C#" Inherits="BelriZo.Folder_X" %>
<form id="Form1" runat="server"></form>
