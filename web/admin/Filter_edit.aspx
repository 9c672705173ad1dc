<%@ Page Language="C#" Inherits="BelriZo.filter_edit3" %>
<form id="Form1" runat="server">
<table class="form">
<tr><td colspan="2" class="title"><asp:Label id="lblTitle" runat="server" /><asp:CheckBox id="chkInbound" style="display:none" runat="server" /></td></tr>
<tr><td><asp:Label id="lblName" runat="server" /></td><td><asp:TextBox id="txtRuleName" runat="server" /> <asp:CheckBox id="chkEnabled" Checked="true" runat="server" /> <asp:CheckBox id="chkUseNext" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Label id="lblEditFilter1" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkFromEnabled" runat="server" /></td><td><asp:DropDownList id="cboFromRel" runat="server" /> <asp:TextBox id="txtFromValue" runat="server" /> <asp:CheckBox id="chkFromMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkReceiverEnabled" runat="server" /></td><td><asp:DropDownList id="cboReceiverRel" runat="server" /> <asp:TextBox id="txtReceiverValue" runat="server" /> <asp:CheckBox id="chkReceiverMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkSubjectEnabled" runat="server" /></td><td><asp:DropDownList id="cboSubjectRel" runat="server" /> <asp:TextBox id="txtSubjectValue" runat="server" /> <asp:CheckBox id="chkSubjectMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkSenderEnabled" runat="server" /></td><td><asp:DropDownList id="cboSenderRel" runat="server" /> <asp:TextBox id="txtSenderValue" runat="server" /> <asp:CheckBox id="chkSenderMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkBodyTextEnabled" runat="server" /></td><td><asp:DropDownList id="cboBodyTextRel" runat="server" /> <asp:TextBox id="txtBodyTextValue" runat="server" /> <asp:CheckBox id="chkBodyTextMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkAttachnameEnabled" runat="server" /></td><td><asp:DropDownList id="cboAttachNameRel" runat="server" /> <asp:TextBox id="txtAttachNameValue" runat="server" /> <asp:CheckBox id="chkAttachnameMatch" runat="server" /></td></tr>
<tr><td><asp:CheckBox id="chkSizeEnabled" runat="server" /></td><td><asp:DropDownList id="cboSizeRel" runat="server"><asp:ListItem Value="6" Text="&lt;" /><asp:ListItem Value="7" Text="&gt;=" /></asp:DropDownList> <asp:TextBox id="txtSizeValue" runat="server" /> K <asp:RangeValidator id="RangeValidator1" ControlToValidate="txtSizeValue" Type="Integer" MinimumValue="0" MaximumValue="2147483647" EnableClientScript="false" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Label id="lblEditFilter2" runat="server" /></td></tr>
<tr><td colspan="2"><asp:CheckBox id="chkRefuse" runat="server" /></td></tr>
<tr><td colspan="2"><asp:CheckBox id="chkReturn" runat="server" /> <asp:TextBox id="txtReturnMessage" Width="300" runat="server" /></td></tr>
<tr><td colspan="2"><asp:CheckBox id="chkForwardEnabled" runat="server" /> <asp:TextBox id="txtForward" runat="server" /> <asp:CheckBox id="chkSaveForward" runat="server" /></td></tr>
<tr><td colspan="2"><asp:CheckBox id="chkSavetoEnabled" runat="server" /> <asp:DropDownList id="cboSaveToFolder" runat="server" /></td></tr>
<tr><td colspan="2"><asp:CheckBox id="chkReplyEnabled" runat="server" /><br /><asp:TextBox id="txtReply" TextMode="MultiLine" Rows="4" Columns="60" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <asp:Button id="btnCancel" OnClientClick="location.href='filter.aspx?inbound=1';return false;" runat="server" /> <asp:Button id="btnReturn" OnClientClick="location.href='filter.aspx?inbound=1';return false;" runat="server" /></td></tr>
</table>
</form>
