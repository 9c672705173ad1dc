<%@ Page Language="C#" Inherits="BelriZo.user_info" %>
<form id="Form1" method="post" runat="server">
<script type="text/javascript">function goBack() { location = 'setup.aspx'; if (window.event) window.event.returnValue = false; }</script>
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<p><asp:Label id="lblEdit" runat="server" /> <asp:Button id="btnOK" runat="server" /> <asp:Button id="btnCancel" runat="server" /></p>
<table class="form">
<tr><td><asp:Label id="lblName" runat="server" /></td><td><asp:TextBox id="txtUsername" runat="server" /></td></tr>
<tr><td><asp:Label id="lblIDNo" runat="server" /></td><td><asp:TextBox id="txtCardID" runat="server" /></td></tr>
<tr><td><asp:Label id="lblSex" runat="server" /></td><td><asp:DropDownList id="cboGender" runat="server" /></td></tr>
<tr><td><asp:Label id="lblBirthday" runat="server" /></td><td><asp:DropDownList id="cboYear" runat="server" /> / <asp:DropDownList id="cboMonth" runat="server" /> / <asp:DropDownList id="cboDay" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMarried" runat="server" /></td><td><asp:DropDownList id="cboMarital" runat="server" /></td></tr>
<tr><td><asp:Label id="lblContury" runat="server" /></td><td><asp:TextBox id="txtCountry" runat="server" /></td></tr>
<tr><td><asp:Label id="lblProvince" runat="server" /></td><td><asp:TextBox id="txtProvince" runat="server" /></td></tr>
<tr><td><asp:Label id="lblEducation" runat="server" /></td><td><asp:TextBox id="txtEducation" runat="server" /></td></tr>
<tr><td><asp:Label id="lblTel" runat="server" /></td><td><asp:TextBox id="txtTel" runat="server" /></td></tr>
<tr><td><asp:Label id="lblMobile" runat="server" /></td><td><asp:TextBox id="txtMobile" runat="server" /></td></tr>
<tr><td><asp:Label id="lblFax" runat="server" /></td><td><asp:TextBox id="txtFax" runat="server" /></td></tr>
<tr><td><asp:Label id="lblDept" runat="server" /></td><td><asp:TextBox id="txtDept" runat="server" /></td></tr>
<tr><td><asp:Label id="lblPosition" runat="server" /></td><td><asp:TextBox id="txtPosition" runat="server" /></td></tr>
<tr><td><asp:Label id="lblAddress" runat="server" /></td><td><asp:TextBox id="txtAddress" runat="server" /></td></tr>
<tr><td><asp:Label id="lblZip" runat="server" /></td><td><asp:TextBox id="txtZip" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="btnOK2" runat="server" /> <asp:Button id="btnCancel2" OnClientClick="goBack()" runat="server" /></td></tr>
</table>
</form>
