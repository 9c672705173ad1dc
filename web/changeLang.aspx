<%@ Page Language="C#" Inherits="BelriZo.ChangeLang" %>
<form id="form1" runat="server"></form>
