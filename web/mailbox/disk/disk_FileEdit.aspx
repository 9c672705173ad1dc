<%@ Page Language="C#" Inherits="BelriZo.Disk_FileEdit" ValidateRequest="false" %>
<form id="Form1" method="post" runat="server">
<p><asp:Label id="lblTitle" runat="server" /></p>
<p><asp:Label id="lblFilename" runat="server" />: <asp:Label id="lblFile" runat="server" /></p>
<asp:TextBox id="txtFile" TextMode="MultiLine" Rows="25" Columns="90" runat="server" />
<p><asp:Button id="Button1" runat="server" /> <asp:Button id="btnCancel" runat="server" OnClientClick="history.back();return false;" /></p>
</form>
