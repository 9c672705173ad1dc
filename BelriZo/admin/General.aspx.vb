' Admin page code-behind that recomputes per-user usage in tblUser, starts and stops two Windows
' services, sets their start mode in the registry, and clears cached language entries from
' application state. Page_Load sets captions and reads each service's Start value only on the
' first request, then calls ShowStatus. The service button handlers and the refresh handler also
' end by calling ShowStatus, so state labels and button captions follow each action. The name
' constants and the literal registry key paths refer to the same two services, so renaming a
' service means changing both.
Imports Microsoft.Win32
Imports System.ServiceProcess

Partial Class admin_General
    Inherits PageBaseAdmin
    Private Const SMTP_SVR_NAME As String = "lanusmtp"
    Private Const POP3_SVR_NAME As String = "lanupop3"

    Protected Sub btnSetUserUsed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetUserUsed.Click
        Dim i As Long
        With New LocalDataInterface
            ' The WHERE clause limits the update to rows whose stored value differs from the
            ' function result, so the returned count is the number of users actually changed, and
            ' it is zero when all are already in sync.
            i = .DalCommands.ExecuteNonQuery("Update tblUser set used=dbo.funUserUsed(id) where used<>dbo.funUserUsed(id)")
        End With
        Globals.HintTo(GetFieldValue("SYN_USER_USED_OK") & " (" & i.ToString & ")", "")
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            btnSetUserUsed.Text = GetFieldValue("SYN_USER_USED")
            lblPop3.Text = "POP3"
            lblSmtp.Text = "SMTP"
            btnRefresh.Text = GetFieldValue("REFRESH")
            lblTitle1.Text = GetFieldValue("SERVICE_CTRL")
            optPop3.Text = GetFieldValue("AUTO_START")
            optSmtp.Text = optPop3.Text
            Button2.Text = GetFieldValue("CLEAR_LANG_CACHE")

            Try
                ' A Start value of 2 means automatic start and any other value is treated as not
                ' automatic; a missing Start value defaults to 2. If the service key does not
                ' exist, OpenSubKey returns Nothing and the call throws.
                If Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\lanupop3", False).GetValue("Start", 2) = 2 Then
                    optPop3.Checked = True
                Else
                    optPop3.Checked = False
                End If
            Catch ex As Exception
                ' Any failure, such as a missing key or denied registry access, leaves the
                ' checkbox disabled rather than showing a wrong state.
                optPop3.Enabled = False
            End Try

            Try
                If Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\lanusmtp", False).GetValue("Start", 2) = 2 Then
                    optSmtp.Checked = True
                Else
                    optSmtp.Checked = False
                End If
            Catch ex As Exception
                optSmtp.Enabled = False
            End Try
            ShowStatus()
        End If
    End Sub

    Private Sub ShowStatus()
        Dim s As ServiceControllerStatus = SC.GetServiceStatus(SMTP_SVR_NAME)
        lblSmtpState.Text = s.ToString
        ' Only the Stopped and Running states set a caption, so a pending state leaves the button
        ' with its previous text.
        If s = ServiceControllerStatus.Stopped Then
            btnSMTP.Text = GetFieldValue("START")
        ElseIf s = ServiceControllerStatus.Running Then
            btnSMTP.Text = GetFieldValue("STOP")
        End If

        s = SC.GetServiceStatus(POP3_SVR_NAME)
        lblPop3State.Text = s.ToString
        If s = ServiceControllerStatus.Stopped Then
            btnPop3.Text = GetFieldValue("START")
        ElseIf s = ServiceControllerStatus.Running Then
            btnPop3.Text = GetFieldValue("STOP")
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        LangStr.GbToBig5()
        Globals.HintTo(GetFieldValue("COMPLETE"), "")
    End Sub

    Protected Sub btnSMTP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSMTP.Click
        Try
            ' Only a running service is stopped and only a stopped one is started; a pending state
            ' falls through and nothing changes.
            Select Case SC.GetServiceStatus(SMTP_SVR_NAME)
                Case ServiceControllerStatus.Running
                    SC.StopService(SMTP_SVR_NAME)
                Case ServiceControllerStatus.Stopped
                    SC.StartService(SMTP_SVR_NAME)
            End Select
        Catch ex As Exception
            Globals.EndOut(ex.Message)
        End Try
        ShowStatus()
    End Sub

    Protected Sub btnPop3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPop3.Click
        Try
            Select Case SC.GetServiceStatus(POP3_SVR_NAME)
                Case ServiceControllerStatus.Running
                    SC.StopService(POP3_SVR_NAME)
                Case ServiceControllerStatus.Stopped
                    SC.StartService(POP3_SVR_NAME)
            End Select
        Catch ex As Exception
            Globals.EndOut(ex.Message)
        End Try
        ShowStatus()
    End Sub

    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ShowStatus()
    End Sub

    Protected Sub optSmtp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSmtp.CheckedChanged
        Try
            ' Checked writes 2 (automatic) and unchecked writes 3 (manual); opening the key
            ' writable needs registry write rights for the process.
            Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\lanusmtp", True).SetValue("Start", IIf(optSmtp.Checked, 2, 3))
        Catch ex As Exception
            Globals.EndOut(ex.Message)
        End Try
    End Sub

    Protected Sub optPop3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPop3.CheckedChanged
        Try
            Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\lanupop3", True).SetValue("Start", IIf(optPop3.Checked, 2, 3))
        Catch ex As Exception
            Globals.EndOut(ex.Message)
        End Try
    End Sub

    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim i As Integer = 0
        Dim act As Integer = 0
        While i < Application.Count
            ' The index advances only when nothing is removed, because RemoveAt shifts later keys
            ' down. With keys LANG_a, X, LANG_b, the loop removes index 0, steps past X, then
            ' removes LANG_b, so act ends at 2.
            If Application.Keys(i).StartsWith("LANG_") Then
                Application.RemoveAt(i)
                act += 1
            Else
                i += 1
            End If
        End While

        Globals.HintTo(GetFieldValue("COMPLETE") & "(" & act & ")", "")
    End Sub
End Class
