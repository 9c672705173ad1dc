<%@ Page Language="C#" Inherits="BelriZo.Disk_Upload" %>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<p><asp:Label id="lblUTo" runat="server" />: <asp:Label id="lblCurPath" runat="server" /></p>
<table>
<tr><td><asp:Label id="Label1" runat="server" /> 1</td><td><input type="file" id="file1" runat="server" /></td></tr>
<tr><td><asp:Label id="Label2" runat="server" /> 2</td><td><input type="file" id="File2" runat="server" /></td></tr>
<tr><td><asp:Label id="Label3" runat="server" /> 3</td><td><input type="file" id="File3" runat="server" /></td></tr>
<tr><td><asp:Label id="Label4" runat="server" /> 4</td><td><input type="file" id="File4" runat="server" /></td></tr>
<tr><td><asp:Label id="Label5" runat="server" /> 5</td><td><input type="file" id="File5" runat="server" /></td></tr>
</table>
<p><asp:Label id="lblIntro" runat="server" /></p>
<p><asp:Button id="Button1" runat="server" /> <asp:Button id="Button2" runat="server" OnClientClick="history.back();return false;" /></p>
</form>
