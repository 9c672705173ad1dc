<%@ Page Language="C#" Inherits="BelriZo.Compose" %>
<%@ Register TagPrefix="FCKeditorV2" Namespace="FredCK.FCKeditorV2" Assembly="BelriZo" %>
<form id="msg" method="post" runat="server">
<table width="100%"><tr><td valign="top">
<table class="form" width="100%">
<tr><td colspan="2"><asp:Button id="btnSend" runat="server" /> <asp:Button id="btnSave" runat="server" /> <asp:Button id="btnCancel1" runat="server" /></td></tr>
<tr><td>To</td><td><asp:TextBox id="headerto" Columns="80" runat="server" /></td></tr>
<tr><td>CC</td><td><asp:TextBox id="headercc" Columns="80" runat="server" /></td></tr>
<tr><td>BCC</td><td><asp:TextBox id="headerbcc" Columns="80" runat="server" /></td></tr>
<tr><td>Subject</td><td><asp:TextBox id="headersubject" Columns="80" runat="server" /></td></tr>
<tr><td>Attachments</td><td><asp:TextBox id="attachedfiles" Columns="60" ReadOnly="true" runat="server" /> <a href="#" onclick="window.open('add_attach.aspx','attach','width=500,height=400,scrollbars=yes');return false;">+</a></td></tr>
<tr><td></td><td><asp:DropDownList id="Priority" runat="server" /> <asp:DropDownList id="charset" runat="server"><asp:ListItem Value="utf-8">utf-8</asp:ListItem><asp:ListItem Value="gb2312">gb2312</asp:ListItem><asp:ListItem Value="big5">big5</asp:ListItem><asp:ListItem Value="iso-8859-1">iso-8859-1</asp:ListItem></asp:DropDownList> <asp:CheckBox id="chkSave_sentmsg" runat="server" /> <asp:Button id="Button1" runat="server" /><span style="display:none"><asp:CheckBox id="chkHTML" Checked="true" runat="server" /></span></td></tr>
<tr><td colspan="2"><asp:TextBox id="txtEditor" TextMode="MultiLine" Rows="20" Columns="90" Visible="false" runat="server" /><FCKeditorV2:FCKeditor id="htmlEditor" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="btnSend2" runat="server" /> <asp:Button id="Button5" runat="server" /> <asp:Button id="btnCancel2" runat="server" /></td></tr>
</table>
</td><td valign="top"><asp:Literal id="ltrAddrList" runat="server" /></td></tr></table>
</form>
