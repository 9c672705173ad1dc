<%@ Page Language="C#" Inherits="BelriZo.mailbox_Search" %>
<form id="form1" method="post" runat="server">
<table class="form">
<tr><td>Subject</td><td><asp:DropDownList id="cboSubjectRel" runat="server" /> <asp:TextBox id="txtSubject" runat="server" /></td></tr>
<tr><td>From</td><td><asp:DropDownList id="cboFromRel" runat="server" /> <asp:TextBox id="txtFrom" runat="server" /></td></tr>
<tr><td>Sender name</td><td><asp:DropDownList id="cboFromNameRel" runat="server" /> <asp:TextBox id="txtFromName" runat="server" /></td></tr>
<tr><td>Date</td><td><asp:DropDownList id="cboDateRel" runat="server" /> <asp:DropDownList id="cboYear" runat="server" /> / <asp:DropDownList id="cboMonth" runat="server" /> / <asp:DropDownList id="cboDay" runat="server" /></td></tr>
<tr><td>Size</td><td><asp:DropDownList id="cboSizeRel" runat="server" /> <asp:TextBox id="txtSize" Columns="8" runat="server" /> KB</td></tr>
<tr><td>Folders</td><td><asp:Literal id="ltrFolders" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /></td></tr>
</table>
<table class="form"><asp:Literal id="ltrResult" runat="server" /></table>
</form>
