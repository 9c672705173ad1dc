<%@ Page Language="C#" Inherits="BelriZo._Default" %>
<html><body><form id="Form1" runat="server"></form></body></html>
