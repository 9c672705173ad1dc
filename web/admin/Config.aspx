<%@ Page Language="C#" Inherits="BelriZo.admin_Config" %>
<form id="form1" runat="server">
<table class="form">
<tr><td colspan="2" class="title">[Common]</td></tr>
<tr><td>domain</td><td><asp:TextBox id="Common_Domain" Width="300" runat="server" /></td></tr>
<tr><td>connString</td><td><asp:TextBox id="Common_ConnString" Width="300" runat="server" /></td></tr>
<tr><td>HostName</td><td><asp:TextBox id="Common_HostName" Width="300" runat="server" /></td></tr>
<tr><td>HostId</td><td><asp:TextBox id="Common_HostID" Width="300" runat="server" /></td></tr>
<tr><td>Note_Size</td><td><asp:TextBox id="Common_Note_Size" Width="300" runat="server" /></td></tr>
<tr><td>AntivirusType</td><td><asp:DropDownList id="Common_AntivirusType" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /></asp:DropDownList></td></tr>
<tr><td>AntivirusPath</td><td><asp:TextBox id="Common_AntivirusPath" Width="300" runat="server" /></td></tr>
<tr><td>ScanAttachment</td><td><asp:CheckBox id="Common_ScanAttach" runat="server" /></td></tr>
<tr><td>MaxScanSize</td><td><asp:TextBox id="Common_MaxScanSize" Width="300" runat="server" /></td></tr>
<tr><td colspan="2" class="title">[POP3]</td></tr>
<tr><td>Port</td><td><asp:TextBox id="Pop3_Port" Width="300" runat="server" /></td></tr>
<tr><td>Max_Threads</td><td><asp:TextBox id="Pop3_MaxThread" Width="300" runat="server" /></td></tr>
<tr><td>Max_Error</td><td><asp:TextBox id="Pop3_MaxError" Width="300" runat="server" /></td></tr>
<tr><td>Max_Wait</td><td><asp:TextBox id="Pop3_MaxWait" Width="300" runat="server" /></td></tr>
<tr><td>LogToText</td><td><asp:CheckBox id="Pop3_LogToText" runat="server" /></td></tr>
<tr><td>LogPath</td><td><asp:TextBox id="Pop3_LogPath" Width="300" runat="server" /></td></tr>
<tr><td>Max_Login_Count</td><td><asp:TextBox id="Pop3_Max_Login_Count" Width="300" runat="server" /></td></tr>
<tr><td>Max_Conn_Per_IP</td><td><asp:TextBox id="Pop3_Max_Conn_Per_IP" Width="300" runat="server" /></td></tr>
<tr><td colspan="2" class="title">[SMTP]</td></tr>
<tr><td>Port</td><td><asp:TextBox id="SMTP_Port" Width="300" runat="server" /></td></tr>
<tr><td>Max_Threads</td><td><asp:TextBox id="Smtp_MaxThread" Width="300" runat="server" /></td></tr>
<tr><td>Max_Error</td><td><asp:TextBox id="SMTP_MaxError" Width="300" runat="server" /></td></tr>
<tr><td>Max_Wait</td><td><asp:TextBox id="SMTP_MaxWait" Width="300" runat="server" /></td></tr>
<tr><td>LogToText</td><td><asp:CheckBox id="SMTP_LogToText" runat="server" /></td></tr>
<tr><td>LogExToText</td><td><asp:CheckBox id="SMTP_LogExToText" runat="server" /></td></tr>
<tr><td>LogPath</td><td><asp:TextBox id="SMTP_LogPath" Width="300" runat="server" /></td></tr>
<tr><td>Max_Login_Count</td><td><asp:TextBox id="SMTP_Max_Login_Count" Width="300" runat="server" /></td></tr>
<tr><td>Max_Conn_Per_IP</td><td><asp:TextBox id="SMTP_Max_Conn_Per_IP" Width="300" runat="server" /></td></tr>
<tr><td>Max_Ex_Threads</td><td><asp:TextBox id="SMTP_MaxExThread" Width="300" runat="server" /></td></tr>
<tr><td>mxTimeOut</td><td><asp:TextBox id="SMTP_mxTimeout" Width="300" runat="server" /></td></tr>
<tr><td>Max_SessionSendTimes</td><td><asp:TextBox id="SMTP_MaxSessionSendTimes" Width="300" runat="server" /></td></tr>
<tr><td>Max_Rcpt</td><td><asp:TextBox id="SMTP_MaxRcpt" Width="300" runat="server" /></td></tr>
<tr><td>Max_Mail_Size</td><td><asp:TextBox id="Smtp_MaxMailSize" Width="300" runat="server" /></td></tr>
<tr><td>DNS</td><td><asp:TextBox id="SMTP_DNS" Width="300" runat="server" /></td></tr>
<tr><td>HELO_Domain</td><td><asp:TextBox id="SMTP_HeloDomain" Width="300" runat="server" /></td></tr>
<tr><td>DnsCache</td><td><asp:TextBox id="SMTP_DnsCache" Width="300" runat="server" /></td></tr>
<tr><td>LogCmds</td><td><asp:CheckBox id="SMTP_LogCmds" runat="server" /></td></tr>
<tr><td>EnableSendInterval</td><td><asp:CheckBox id="Smtp_EnableSendInterval" runat="server" /></td></tr>
<tr><td>ReturnMsgSubject</td><td><asp:TextBox id="SMTP_ReturnMsgSubject" Width="300" runat="server" /></td></tr>
<tr><td>ReturnTemplet</td><td><asp:TextBox id="SMTP_ReturnTemplet" TextMode="MultiLine" Rows="4" Columns="60" runat="server" /></td></tr>
<tr><td>WarningSubject</td><td><asp:TextBox id="SMTP_WarningMsgSubject" Width="300" runat="server" /></td></tr>
<tr><td>WarningTemplet</td><td><asp:TextBox id="SMTP_WarningTemplet" TextMode="MultiLine" Rows="4" Columns="60" runat="server" /></td></tr>
<tr><td>VirusTemplet</td><td><asp:TextBox id="SMTP_VirusTemplet" TextMode="MultiLine" Rows="4" Columns="60" runat="server" /></td></tr>
<tr><td>RBLHost</td><td><asp:TextBox id="SMTP_RblHost" Width="300" runat="server" /></td></tr>
<tr><td>RBLAction</td><td><asp:DropDownList id="SMTP_RBLAction" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /></asp:DropDownList></td></tr>
<tr><td>EnableRBL</td><td><asp:CheckBox id="SMTP_EnableRBL" runat="server" /></td></tr>
<tr><td colspan="2" class="title">[DELIVERY]</td></tr>
<tr><td>First</td><td><asp:TextBox id="Smtp_FirstDelay" Width="300" runat="server" /></td></tr>
<tr><td>Second</td><td><asp:TextBox id="Smtp_SecondDelay" Width="300" runat="server" /></td></tr>
<tr><td>Third</td><td><asp:TextBox id="Smtp_ThirdDelay" Width="300" runat="server" /></td></tr>
<tr><td>Others</td><td><asp:TextBox id="Smtp_OthersDelay" Width="300" runat="server" /></td></tr>
<tr><td>Warning</td><td><asp:TextBox id="Smtp_Warning" Width="300" runat="server" /></td></tr>
<tr><td>Giveup</td><td><asp:TextBox id="SMTP_Giveup" Width="300" runat="server" /></td></tr>
<tr><td></td><td><asp:Button id="Button1" runat="server" /> <asp:Button id="Button2" OnClientClick="location.href=location.href;return false;" runat="server" /></td></tr>
</table>
</form>
