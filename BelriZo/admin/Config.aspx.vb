' Shows the mail server's config.ini settings in an admin form and writes them back. On the first
' request Page_Load sets the button captions and calls LoadIni, which reads the file under the
' binPath app setting through the POP3 and SMTP config readers and copies each value into its
' control. A postback from the save button calls SaveIni, which writes every control into the
' Common, POP3, SMTP and DELIVERY sections of that same file and saves it; then a hint is shown.
' Both methods build the path from binPath the same way, so the file read is the file written.
Imports System.IO
Imports BrisaTo.Config
Partial Class admin_Config
    Inherits PageBaseAdmin
    ''' <summary>
    ''' Controls are filled only when config.ini exists; otherwise they keep their markup defaults.
    ''' Both readers open the same file, and the Common section fields are taken from the SMTP
    ''' reader.
    ''' </summary>
    Private Sub LoadIni()
        Dim AppPath As String = Globals.GetAppSetting("binPath", "")
        If Not File.Exists(AppPath & "\config.ini") Then

        Else
            Dim Config As BrisaTo.Config.POP3 = New BrisaTo.Config.POP3(AppPath & "\config.ini")
            Dim ConfigSMTP As BrisaTo.Config.SMTP = New BrisaTo.Config.SMTP(AppPath & "\config.ini")

            Common_ConnString.Text = ConfigSMTP.ConnStr
            Common_Domain.Text = ConfigSMTP.Domain
            Common_HostName.Text = ConfigSMTP.HostName
            Common_HostID.Text = ConfigSMTP.HostID
            Common_Note_Size.Text = ConfigSMTP.NoteSize
            Common_AntivirusType.SelectedValue = ConfigSMTP.AntiVirusType
            Common_AntivirusPath.Text = ConfigSMTP.AntiVirusPath
            Common_ScanAttach.Checked = ConfigSMTP.ScanAttach
            Common_MaxScanSize.Text = ConfigSMTP.MaxScanSize

            Pop3_Port.Text = Config.Port
            Pop3_MaxThread.Text = Config.Max_Threads
            Pop3_MaxError.Text = Config.Max_Err
            Pop3_MaxWait.Text = Config.Max_Wait
            Pop3_LogPath.Text = Config.LogPath
            Pop3_LogToText.Checked = Config.LogToText
            Pop3_Max_Login_Count.Text = Config.MaxLoginCount
            Pop3_Max_Conn_Per_IP.Text = Config.MAX_CONN_PER_IP

            SMTP_Port.Text = ConfigSMTP.Port
            Smtp_MaxThread.Text = ConfigSMTP.Max_Threads
            SMTP_MaxError.Text = ConfigSMTP.Max_Err
            SMTP_MaxWait.Text = ConfigSMTP.Max_Wait
            SMTP_LogPath.Text = ConfigSMTP.LogPath
            SMTP_LogToText.Checked = ConfigSMTP.LogToText
            SMTP_Max_Login_Count.Text = ConfigSMTP.MaxLoginCount
            SMTP_Max_Conn_Per_IP.Text = ConfigSMTP.MAX_CONN_PER_IP
            SMTP_MaxExThread.Text = ConfigSMTP.Max_Ex_Threads
            SMTP_mxTimeout.Text = ConfigSMTP.MXTimeOut
            Smtp_MaxMailSize.Text = ConfigSMTP.Max_Mail_Size
            SMTP_MaxSessionSendTimes.Text = ConfigSMTP.MaxSessionSendTimes
            SMTP_MaxRcpt.Text = ConfigSMTP.Max_Rcpt
            SMTP_LogExToText.Checked = ConfigSMTP.LogExToText
            SMTP_DnsCache.Text = ConfigSMTP.DNSCache
            SMTP_LogCmds.Checked = ConfigSMTP.LogCmds
            Smtp_EnableSendInterval.Checked = ConfigSMTP.EnableSendInterval

            ' These retry timings come from the reader's DeliveryInterval values and go back to
            ' the DELIVERY section in SaveIni.
            Smtp_Warning.Text = ConfigSMTP.DeliveryInterval.Warning
            SMTP_Giveup.Text = ConfigSMTP.DeliveryInterval.GiveUp
            Smtp_FirstDelay.Text = ConfigSMTP.DeliveryInterval.First
            Smtp_SecondDelay.Text = ConfigSMTP.DeliveryInterval.Second
            Smtp_ThirdDelay.Text = ConfigSMTP.DeliveryInterval.Third
            Smtp_OthersDelay.Text = ConfigSMTP.DeliveryInterval.Others

            ' The text is cleared first because the loop appends to it. Separators go before every
            ' item after the first, so {"a","b"} becomes "a,b". The limit check runs after the
            ' append, so at i = 101 that item is added and the loop stops, which leaves at most
            ' 102 servers. SaveIni stores this comma string as the SMTP DNS key.
            SMTP_DNS.Text = ""
            Dim i As Integer
            For i = 0 To ConfigSMTP.DNS.Count - 1
                If i > 0 Then
                    SMTP_DNS.Text &= ","
                End If
                SMTP_DNS.Text &= ConfigSMTP.DNS.Item(i)
                If i > 100 Then
                    Exit For
                End If
            Next
            SMTP_HeloDomain.Text = ConfigSMTP.HELO_Domain

            ' The RBL hosts are joined with a comma after each one, and the last comma is cut off
            ' below. {"x","y"} becomes "x,y". With no RblHost key there are none.
            If Not ConfigSMTP.RBLHosts Is Nothing Then
                For i = 0 To ConfigSMTP.RBLHosts.Length - 1
                    SMTP_RblHost.Text &= ConfigSMTP.RBLHosts(i) & ","
                Next
            End If
            If SMTP_RblHost.Text <> "" Then
                SMTP_RblHost.Text = SMTP_RblHost.Text.Substring(0, SMTP_RblHost.Text.Length - 1)
            End If
            SMTP_RBLAction.SelectedValue = ConfigSMTP.RBLAction

            SMTP_EnableRBL.Checked = ConfigSMTP.EnableRBL

            SMTP_ReturnMsgSubject.Text = ConfigSMTP.ReturnMsgSubject
            ' Template line breaks were saved as the text \r\n by SaveIni, and the reader's value
            ' is shown here as it comes.
            SMTP_ReturnTemplet.Text = ConfigSMTP.ReturnTemplet
            SMTP_WarningMsgSubject.Text = ConfigSMTP.WarningSubject
            SMTP_WarningTemplet.Text = ConfigSMTP.WarningTemplet
            SMTP_VirusTemplet.Text = ConfigSMTP.VirusTemplet
        End If

    End Sub
    ''' <summary>
    ''' Writes every field, even when LoadIni found no file, so the form's current contents become
    ''' the whole stored configuration for these keys. The domain and connection string are trimmed;
    ''' all other text is stored as typed.
    ''' </summary>
    Private Sub SaveIni()
        Dim AppPath As String = Globals.GetAppSetting("binPath", "")
        Dim INI As BrisaTo.Profile.INIFile = New BrisaTo.Profile.INIFile(AppPath & "\config.ini")
        INI.SetValue("Common", "domain", Common_Domain.Text.Trim)
        INI.SetValue("Common", "connString", Common_ConnString.Text.Trim)
        INI.SetValue("Common", "HostName", Common_HostName.Text)
        INI.SetValue("Common", "HostId", Common_HostID.Text)
        INI.SetValue("Common", "Note_Size", Common_Note_Size.Text)
        INI.SetValue("Common", "AntivirusType", Common_AntivirusType.SelectedValue)
        INI.SetValue("Common", "AntivirusPath", Common_AntivirusPath.Text)
        INI.SetValue("Common", "ScanAttachment", Common_ScanAttach.Checked)
        INI.SetValue("Common", "MaxScanSize", Common_MaxScanSize.Text)

        INI.SetValue("POP3", "Port", Pop3_Port.Text)
        INI.SetValue("POP3", "Max_Threads", Pop3_MaxThread.Text)
        INI.SetValue("POP3", "Max_Error", Pop3_MaxError.Text)
        INI.SetValue("POP3", "Max_Wait", Pop3_MaxWait.Text)
        INI.SetValue("POP3", "LogToText", Pop3_LogToText.Checked)
        ' The POP3 log path is written only when the path in the form differs, ignoring case and
        ' surrounding spaces, from the log folder under binPath, which is the default; the default
        ' removes the key, so a path set back to it is saved too.
        If Pop3_LogPath.Text.Trim.ToLower <> (AppPath & "\log").ToLower Then
            ' The path is stored untrimmed, even though the comparison above trims it.
            INI.SetValue("POP3", "LogPath", Pop3_LogPath.Text)
        Else
            ' For example, with binPath C:\Mail\bin, the entry " C:\MAIL\BIN\Log " matches after
            ' trimming and lowering, so the key is removed.
            INI.DeleteKey("POP3", "LogPath")
        End If
        INI.SetValue("POP3", "Max_Login_Count", Pop3_Max_Login_Count.Text)
        INI.SetValue("POP3", "Max_Conn_Per_IP", Pop3_Max_Conn_Per_IP.Text)

        INI.SetValue("SMTP", "Port", SMTP_Port.Text)
        INI.SetValue("SMTP", "Max_Threads", Smtp_MaxThread.Text)
        INI.SetValue("SMTP", "Max_Error", SMTP_MaxError.Text)
        INI.SetValue("SMTP", "Max_Wait", SMTP_MaxWait.Text)
        INI.SetValue("SMTP", "LogToText", SMTP_LogToText.Checked)
        INI.SetValue("SMTP", "LogExToText", SMTP_LogExToText.Checked)
        ' Same rule as for POP3.
        If SMTP_LogPath.Text.Trim.ToLower <> (AppPath & "\log").ToLower Then
            INI.SetValue("SMTP", "LogPath", SMTP_LogPath.Text)
        Else
            INI.DeleteKey("SMTP", "LogPath")
        End If
        INI.SetValue("SMTP", "Max_Login_Count", SMTP_Max_Login_Count.Text)
        INI.SetValue("SMTP", "Max_Conn_Per_IP", SMTP_Max_Conn_Per_IP.Text)
        INI.SetValue("SMTP", "Max_Ex_Threads", SMTP_MaxExThread.Text)
        INI.SetValue("SMTP", "mxTimeOut", SMTP_mxTimeout.Text)
        INI.SetValue("SMTP", "Max_SessionSendTimes", SMTP_MaxSessionSendTimes.Text)
        INI.SetValue("SMTP", "Max_Rcpt", SMTP_MaxRcpt.Text)
        INI.SetValue("SMTP", "Max_Mail_Size", Smtp_MaxMailSize.Text)

        ' This is the comma-joined list that LoadIni built, or whatever the admin typed in its
        ' place.
        INI.SetValue("SMTP", "DNS", SMTP_DNS.Text)
        INI.SetValue("SMTP", "HELO_Domain", SMTP_HeloDomain.Text)
        INI.SetValue("SMTP", "DnsCache", SMTP_DnsCache.Text)
        INI.SetValue("SMTP", "LogCmds", SMTP_LogCmds.Checked)

        INI.SetValue("SMTP", "EnableSendInterval", Smtp_EnableSendInterval.Checked)

        INI.SetValue("SMTP", "ReturnMsgSubject", SMTP_ReturnMsgSubject.Text)
        ' Only CRLF pairs are turned into the text \r\n, which keeps each template on one INI
        ' line; a lone LF stays as it is.
        INI.SetValue("SMTP", "ReturnTemplet", SMTP_ReturnTemplet.Text.Replace(vbCrLf, "\r\n"))
        INI.SetValue("SMTP", "WarningSubject", SMTP_WarningMsgSubject.Text)
        INI.SetValue("SMTP", "WarningTemplet", SMTP_WarningTemplet.Text.Replace(vbCrLf, "\r\n"))
        INI.SetValue("SMTP", "VirusTemplet", SMTP_VirusTemplet.Text.Replace(vbCrLf, "\r\n"))

        ' The comma-joined host list from the form is written as one value.
        INI.SetValue("SMTP", "RBLHost", SMTP_RblHost.Text)
        INI.SetValue("SMTP", "RBLAction", SMTP_RBLAction.SelectedValue)
        INI.SetValue("SMTP", "EnableRBL", SMTP_EnableRBL.Checked)

        ' These keys are the ones LoadIni reads through DeliveryInterval, so the section and key
        ' names here must match the reader.
        INI.SetValue("DELIVERY", "First", Smtp_FirstDelay.Text)
        INI.SetValue("DELIVERY", "Second", Smtp_SecondDelay.Text)
        INI.SetValue("DELIVERY", "Third", Smtp_ThirdDelay.Text)
        INI.SetValue("DELIVERY", "Others", Smtp_OthersDelay.Text)
        INI.SetValue("DELIVERY", "Warning", Smtp_Warning.Text)
        INI.SetValue("DELIVERY", "Giveup", SMTP_Giveup.Text)
        ' Every key is set before this single save call, so a field added to the form must be set
        ' above this line to be stored.
        INI.SaveFile()
        INI = Nothing
    End Sub
    ''' <summary>
    ''' LoadIni runs only on the first request. On a postback the controls already hold the posted
    ''' edits, and reloading the file would overwrite them before SaveIni reads them. The captions
    ''' are also set only once and are then kept by view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Button1.Text = GetFieldValue("SAVE")
            Button2.Text = GetFieldValue("CANCEL")
            LoadIni()
        ElseIf Not Request.Form(Button1.UniqueID) Is Nothing Then
            ' Only the save button writes the whole form back to config.ini and then shows the
            ' save hint; a cancel that posts back writes nothing.
            SaveIni()
            ' The hint is shown after SaveIni returns, so an exception during the save skips it.
            Globals.HintTo(GetFieldValue("SAVE_OK"), "")
        End If
    End Sub


End Class
