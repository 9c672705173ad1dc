<%@ Page Language="C#" Inherits="BelriZo.admin_Feedback" %>
<form id="form1" runat="server">
<p class="title">Feedback</p>
</form>
