<%@ Page Language="C#" Inherits="BelriZo.filter_edit2" %>
<form id="Form1" method="post" runat="server">
<p class="title"><asp:Label id="lblTitle" runat="server" /> <asp:Button id="btnReturn" runat="server" OnClientClick="history.back();return false;" /></p>
<asp:CheckBox id="chkInbound" runat="server" Visible="False" />
<table class="form">
<tr><td><asp:Label id="lblName" runat="server" /></td><td colspan="3"><asp:TextBox id="txtRuleName" runat="server" Columns="40" /> <asp:CheckBox id="chkEnabled" runat="server" Checked="True" /> <asp:CheckBox id="chkUseNext" runat="server" /></td></tr>
<tr><td colspan="4" class="title"><asp:Label id="lblEditFilter1" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkFromEnabled" runat="server" /></td><td><asp:DropDownList id="cboFromRel" runat="server" /></td><td><asp:TextBox id="txtFromValue" runat="server" Columns="30" /></td><td><asp:CheckBox id="chkFromMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkReceiverEnabled" runat="server" /></td><td><asp:DropDownList id="cboReceiverRel" runat="server" /></td><td><asp:TextBox id="txtReceiverValue" runat="server" Columns="30" /></td><td><asp:CheckBox id="chkReceiverMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkSubjectEnabled" runat="server" /></td><td><asp:DropDownList id="cboSubjectRel" runat="server" /></td><td><asp:TextBox id="txtSubjectValue" runat="server" Columns="30" /></td><td><asp:CheckBox id="chkSubjectMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkSenderEnabled" runat="server" /></td><td><asp:DropDownList id="cboSenderRel" runat="server" /></td><td><asp:TextBox id="txtSenderValue" runat="server" Columns="30" /></td><td><asp:CheckBox id="chkSenderMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkBodyTextEnabled" runat="server" /></td><td><asp:DropDownList id="cboBodyTextRel" runat="server" /></td><td><asp:TextBox id="txtBodyTextValue" runat="server" Columns="30" /></td><td><asp:CheckBox id="chkBodyTextMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkAttachnameEnabled" runat="server" /></td><td><asp:DropDownList id="cboAttachNameRel" runat="server" /></td><td><asp:TextBox id="txtAttachNameValue" runat="server" Columns="30" /></td><td><asp:CheckBox id="chkAttachnameMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkSizeEnabled" runat="server" /></td><td><asp:DropDownList id="cboSizeRel" runat="server" /></td><td><asp:TextBox id="txtSizeValue" runat="server" Columns="10" /> KB <asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="txtSizeValue" Type="Double" MinimumValue="0" MaximumValue="100000000" Display="Dynamic" /></td><td></td></tr>
<tr><td colspan="4" class="title"><asp:Label id="lblEditFilter2" runat="server" /></td></tr>
<tr><td colspan="4"><asp:CheckBox id="chkRefuse" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkReturn" runat="server" /></td><td colspan="3"><asp:TextBox id="txtReturnMessage" runat="server" TextMode="MultiLine" Rows="3" Columns="50" /></td></tr>
<tr><td><asp:CheckBox id="chkForwardEnabled" runat="server" /></td><td colspan="3"><asp:TextBox id="txtForward" runat="server" Columns="40" /> <asp:CheckBox id="chkSaveForward" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkSavetoEnabled" runat="server" /></td><td colspan="3"><asp:DropDownList id="cboSaveToFolder" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkReplyEnabled" runat="server" /></td><td colspan="3"><asp:TextBox id="txtReply" runat="server" TextMode="MultiLine" Rows="3" Columns="50" /></td></tr>
<tr><td></td><td colspan="3"><asp:Button id="Button1" runat="server" /> <asp:Button id="btnCancel" runat="server" OnClientClick="history.back();return false;" /></td></tr>
</table>
</form>
