' Stand-in for the mail system's own SMTP service (the Windows service lanusmtp, not in this code).
' It receives mail on 127.0.0.1 and hands each message to the BrisaTo library as that service would:
' local recipients through MailStore.Mailbox (filters, auto-reply, forward, return, quota, store),
' the others to the outbound queue through MailStore.ExMail; mail of a signed-in user first meets
' the outbound rules (Filter.Filter). Every two seconds it also delivers the
' pending broadcast messages (DB.BrisatoMail.GetBroadcastMSG) to the enabled users of their domain
' and marks them finished.
' Settings (arguments name=value): bin (the data folder, binPath), conn (the connection string),
' port (default: the port of [smtp] in bin\config.ini, 25).
Module Program
    Public Config As BrisaTo.Config.SMTP

    Sub Main(ByVal args As String())
        Dim settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each a As String In args
            If a.IndexOf("="c) > 0 Then settings(a.Substring(0, a.IndexOf("="c))) = a.Substring(a.IndexOf("="c) + 1)
        Next
        BrisaTo.Global.BinPath = settings("bin")
        BrisaTo.Global.ConnString = settings("conn")
        Config = New BrisaTo.Config.SMTP(settings("bin") & "\config.ini")
        Dim port As Integer = If(settings.ContainsKey("port"), CInt(settings("port")), Config.Port)
        Dim listener As New TcpListener(Net.IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SMTP stand-in on 127.0.0.1:" & port)
        Dim broadcasts As New Threading.Thread(AddressOf DeliverBroadcasts)
        broadcasts.IsBackground = True
        broadcasts.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(AddressOf New Session(client).Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Delivers each pending broadcast, the file bin\message\b&lt;id&gt;.eml of a tblBroadcastMsg row with
    ''' no finish_date, to the Inbox of every enabled user of the row's domain, then marks it finished.
    ''' A file not yet written (or written in the last second) waits for the next round.
    ''' </summary>
    Sub DeliverBroadcasts()
        Do
            Try
                For Each row As DataRow In DB.BrisatoMail.GetBroadcastMSG().Rows
                    Dim file As String = BrisaTo.Global.BinPath & "\message\b" & row("id") & ".eml"
                    If Not IO.File.Exists(file) OrElse IO.File.GetLastWriteTime(file) > Now.AddSeconds(-1) Then Continue For
                    Dim Log As New LogWriter(LogWriter.LogClass.SMTP, Config.LogPath)
                    Dim message As New BrisaTo.Mime.MimeParser(file)
                    Dim sender As New BrisatoUser()
                    sender.Addr = message.From.Email
                    For Each user As DataRow In DB.BrisatoMail.GetEnabledUsers(CStr(row("domain"))).Rows
                        Dim box As New Mailbox(sender, New BrisatoUser(CLng(user("id"))), file, message, Log, False, Config)
                        box.Type = Mailbox.MailType.System
                        box.Save()
                    Next
                    DB.BrisatoMail.FinishBroadcastMSG(row("id"))
                    If Log.LogMessage <> "" Then Log.Flush()
                Next
            Catch ex As Exception
                Console.Error.WriteLine("broadcast: " & ex.Message)
            End Try
            Threading.Thread.Sleep(2000)
        Loop
    End Sub
End Module

''' <summary>One SMTP conversation: EHLO/HELO, AUTH LOGIN, MAIL, RCPT, DATA, RSET, NOOP, QUIT.</summary>
Class Session
    Private ReadOnly Client As TcpClient
    Private Input As IO.BufferedStream
    Private Writer As IO.StreamWriter
    Private AuthUser As BrisatoUser
    Private From As String
    Private ReadOnly Rcpts As New List(Of String)

    Public Sub New(ByVal Client As TcpClient)
        Me.Client = Client
    End Sub

    Public Sub Run()
        Dim Log As New LogWriter(LogWriter.LogClass.SMTP, Config.LogPath)
        Try
            Dim stream As NetworkStream = Client.GetStream()
            Input = New IO.BufferedStream(stream)
            Writer = New IO.StreamWriter(stream, New Text.UTF8Encoding(False))
            Writer.NewLine = vbCrLf
            Writer.AutoFlush = True
            Reply("220 " & Config.HostName & " ESMTP")
            Do
                Dim line As String = ReadLine()
                If line Is Nothing Then Exit Do
                Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                Select Case verb
                    Case "EHLO"
                        Reply("250-" & Config.HostName)
                        Reply("250 AUTH LOGIN")
                    Case "HELO", "NOOP"
                        Reply("250 OK")
                    Case "AUTH"
                        Reply("334 VXNlcm5hbWU6")
                        Dim user As String = Decode(ReadLine())
                        Reply("334 UGFzc3dvcmQ6")
                        Dim pass As String = Decode(ReadLine())
                        AuthUser = Nothing
                        Try
                            Dim u As New BrisatoUser(user)
                            If u.ValidPass(pass) Then AuthUser = u
                        Catch ex As Exception
                        End Try
                        If AuthUser Is Nothing Then
                            Log.AddLog(BrisaTo.Log.LogType.FAILED, "auth " & user)
                            Reply("535 authentication failed")
                        Else
                            Reply("235 authenticated")
                        End If
                    Case "MAIL"
                        From = Address(line)
                        Rcpts.Clear()
                        Reply("250 OK")
                    Case "RCPT"
                        Dim rcpt As String = Address(line)
                        If From Is Nothing Then
                            Reply("503 MAIL first")
                        ElseIf AuthUser Is Nothing AndAlso Not DB.BrisatoMail.IsLocal(rcpt) Then
                            Reply("550 relaying denied")
                        Else
                            Rcpts.Add(rcpt)
                            Reply("250 OK")
                        End If
                    Case "DATA"
                        If Rcpts.Count = 0 Then
                            Reply("503 RCPT first")
                        Else
                            Reply("354 end with <CRLF>.<CRLF>")
                            Reply(Deliver(ReadData(), Log))
                            From = Nothing
                            Rcpts.Clear()
                        End If
                    Case "RSET"
                        From = Nothing
                        Rcpts.Clear()
                        Reply("250 OK")
                    Case "QUIT"
                        Reply("221 bye")
                        Exit Do
                    Case Else
                        Reply("502 command not implemented")
                End Select
            Loop
        Catch ex As IO.IOException
        Finally
            Client.Close()
            If Log.LogMessage <> "" Then Log.Flush()
        End Try
    End Sub

    Private Sub Reply(ByVal Text As String)
        Writer.WriteLine(Text)
    End Sub

    Private Shared Function Decode(ByVal Line As String) As String
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(Line))
    End Function

    Private Shared Function Address(ByVal Line As String) As String
        Dim s As String = Line.Substring(Line.IndexOf(":") + 1).Trim()
        Return s.Trim("<"c, ">"c).Trim()
    End Function

    ''' <summary>Reads the message up to the line holding one dot, undoing dot-stuffing, into a temp file.</summary>
    Private Function ReadData() As String
        Dim file As String = BrisaTo.Fun.Global.GetTempEmlFile("")
        Using w As New IO.FileStream(file, IO.FileMode.Create)
            Do
                Dim data() As Byte = ReadLineBytes()
                If data Is Nothing Then Exit Do
                If data.Length <= 3 AndAlso data(0) = 46 AndAlso (data.Length = 1 OrElse data(1) = 13 OrElse data(1) = 10) Then Exit Do
                Dim start As Integer = If(data(0) = 46, 1, 0)
                w.Write(data, start, data.Length - start)
            Loop
        End Using
        Return file
    End Function

    Private Function ReadLineBytes() As Byte()
        Dim line As New IO.MemoryStream
        Do
            Dim b As Integer = Input.ReadByte()
            If b < 0 Then Return If(line.Length > 0, line.ToArray(), Nothing)
            line.WriteByte(CByte(b))
            If b = 10 Then Return line.ToArray()
        Loop
    End Function

    Private Function ReadLine() As String
        Dim data() As Byte = ReadLineBytes()
        If data Is Nothing Then Return Nothing
        Return Text.Encoding.UTF8.GetString(data).TrimEnd(ControlChars.Cr, ControlChars.Lf)
    End Function

    ''' <summary>
    ''' Hands the message to the library: Mailbox.Save for each local recipient, one ExMail for the
    ''' others. The reply names the first local recipient the library refused and its code.
    ''' </summary>
    Private Function Deliver(ByVal File As String, ByVal Log As LogWriter) As String
        Dim result As String = "250 OK"
        Try
            Dim sender As BrisatoUser = AuthUser
            If sender Is Nothing Then
                sender = New BrisatoUser()
                sender.Addr = From
            End If
            Dim message As New BrisaTo.Mime.MimeParser(File)
            If AuthUser IsNot Nothing Then
                ' Mail a local user sends first meets the outbound system and domain rules: a
                ' refusing rule stops it, a forwarding one adds its address (alone, if no copy is kept).
                Dim rules As New BrisaTo.Filter.Filter(AuthUser, message, Log, False)
                Dim kept As Boolean = rules.CheckRule() <> -65535
                If rules.Refuse Or rules.Bounce Then Return "554 refused by rule"
                If Not kept Then Rcpts.Clear()
                For Each f As String In rules.Forwards
                    Rcpts.Add(f)
                Next
            End If
            Dim remote As New ArrayList
            For Each rcpt As String In Rcpts
                If Not DB.BrisatoMail.IsLocal(rcpt) Then
                    remote.Add(rcpt)
                    Continue For
                End If
                Dim code As Integer
                Try
                    Dim box As New Mailbox(sender, New BrisatoUser(rcpt), File, message, Log, True, Config)
                    box.Type = Mailbox.MailType.Noraml
                    code = box.Save()
                Catch ex As Exception
                    Log.AddLog(BrisaTo.Log.LogType.ERR, rcpt & ": " & ex.Message)
                    code = 1
                End Try
                If code > 0 AndAlso result.StartsWith("250") Then result = "552 " & rcpt & ": " & code
            Next
            If remote.Count > 0 Then Call New ExMail(sender, File, False, remote).Save()
        Finally
            IO.File.Delete(File)
        End Try
        Return result
    End Function
End Class
