<%@ Page Language="C#" Inherits="BelriZo.Add_Attach" %>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<input type="hidden" name="act" value="" />
<table class="form" width="100%">
<tr><td colspan="4"><input type="file" id="uploadfile" runat="server" /> <input type="submit" value="+" onclick="this.form.act.value='';" /></td></tr>
<asp:Literal id="Literal1" runat="server" />
<tr><td colspan="4"><input type="submit" value="-" onclick="this.form.act.value='del';" /> <input type="button" value="OK" onclick="window.close();" /></td></tr>
</table>
</form>
