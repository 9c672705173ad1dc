<%@ Page Language="C#" Inherits="BelriZo.UserOption" %>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /></p>
<table class="form">
<tr><td><asp:Label id="Label1" runat="server" /></td><td><asp:Label id="lblPageSize" runat="server" /> <asp:TextBox id="txtViewCount" Columns="4" runat="server" />
<asp:RangeValidator id="RangeValidator1" ControlToValidate="txtViewCount" Type="Integer" MinimumValue="1" MaximumValue="100" EnableClientScript="false" runat="server" /></td></tr>
<tr><td><asp:Label id="Label2" runat="server" /></td><td><asp:RadioButton id="optDelGoFolder" GroupName="delgo" runat="server" /> <asp:RadioButton id="optDelGoNext" GroupName="delgo" runat="server" /></td></tr>
<tr><td></td><td><asp:CheckBox id="chkViewName" runat="server" /><br /><asp:CheckBox id="chkSaveSent" runat="server" /><br /><asp:CheckBox id="chkAddOrigin" runat="server" /></td></tr>
<tr><td><asp:Label id="Label3" runat="server" /></td><td><asp:TextBox id="txtRePrefix" runat="server" /></td></tr>
<tr><td><asp:Label id="Label4" runat="server" /></td><td><asp:RadioButton id="optNotice0" GroupName="notice" runat="server" /><br /><asp:RadioButton id="optNotice1" GroupName="notice" runat="server" /><br /><asp:RadioButton id="optNotice2" GroupName="notice" runat="server" /></td></tr>
<tr><td><asp:Label id="Label5" runat="server" /></td><td><asp:CheckBox id="chkShowAddress" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <asp:Button id="btnCancel" OnClientClick="location='setup.aspx';return false;" runat="server" /></td></tr>
</table>
</form>
