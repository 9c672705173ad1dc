' Sends one message file over SMTP to a list of recipients. Send2 connects to the first reachable
' server in SMTPServers, then runs a state machine keyed on curProgress in which each server reply
' picks the next command. Each SMTPRcpt ends with its own Success, Message and FatalError, and
' AllFailed stamps all of them when the whole send fails. ProtocolLog, StatusChanged and Sending
' report progress, and WriteLog appends to LogFile. Callers set From, Rcpts, servers and
' MessageFile before calling Send, then read Rcpts and RcptOK for the outcome.
Namespace SMTP

Public Class SMTPRcptCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Each call appends a new recipient whose Success and FatalError start False.
    ''' </summary>
    Public Overloads Sub Add(ByVal [Email] As String)
        Dim Item As New SMTPRcpt([Email])
        MyBase.Add(Item)
    End Sub

    ''' <summary>
    ''' The stored object is cast back to SMTPRcpt, so only SMTPRcpt items should be put in the
    ''' list.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As SMTPRcpt
        Get
            Return CType(MyBase.Item(Index), SMTPRcpt)
        End Get
        Set(ByVal value As SMTPRcpt)
            MyBase.Item(Index) = value
        End Set
    End Property

End Class

''' <summary>
''' Per-recipient result, filled in by Send2 from the server's reply to that recipient's RCPT TO or
''' by AllFailed.
''' </summary>
Public Class SMTPRcpt
    Public Address As String
    Public Success As Boolean = False
    Public Message As String
    ''' <summary>
    ''' True when the server rejected the recipient or the message with a code starting with 5, or
    ''' with a non-numeric code after DATA or QUIT.
    ''' </summary>
    Public FatalError As Boolean = False

    Public Sub New()

    End Sub

    Public Sub New(ByVal [Email] As String)
        Me.Address = [Email]
    End Sub
End Class

    Public Class SMTP
        ''' <summary>
        ''' Raised with the connect notice, every complete server reply line and every command sent.
        ''' </summary>
        Public Delegate Sub ProtocolLogEventHandler(ByVal Data As String)
        Public Event ProtocolLog As ProtocolLogEventHandler
        Public Delegate Sub StatusChangedEventHandler(ByVal Status As SMTP.SendProgress)
        Public Event StatusChanged As StatusChangedEventHandler
        ''' <summary>
        ''' Raised after each chunk of the message file is written, with the running byte count and
        ''' the file length.
        ''' </summary>
        Public Delegate Sub SendingEventHandler(ByVal TotalSent As Long, ByVal TotalSize As Long)
        Public Event Sending As SendingEventHandler
        ''' <summary>
        ''' The current protocol step; the reply handler in Send2 chooses its action from this
        ''' value.
        ''' </summary>
        Public Enum SendProgress
            Closed
            Connecting
            Connected
            HELO
            EHLO
            MailFrom
            Rcpt
            Data
            Send
            Quit
            Auth
            Username
            Password
            BeginData
        End Enum

        ''' <summary>
        ''' Chunk size in bytes used to read and send the message file.
        ''' </summary>
        Private _SendBuffer As Int32 = 65536
        ''' <summary>
        ''' When False, the chunk size is recomputed during sending from the measured bytes per
        ''' second.
        ''' </summary>
        Private _FixSendBuffer As Boolean = True

        Public Property FixSendBuffer() As Boolean
            Get
                Return _FixSendBuffer
            End Get
            Set(ByVal value As Boolean)
                _FixSendBuffer = value
            End Set
        End Property

        Public Property SendBuffer() As Int32
            Get
                Return _SendBuffer
            End Get
            Set(ByVal value As Int32)
                ' Zero and negative values are ignored, so the buffer is always at least one byte.
                If value > 0 Then _SendBuffer = value
            End Set
        End Property

        Private _Rcpts As SMTPRcptCollection
        Public Property Rcpts() As SMTPRcptCollection
            Get
                Return _Rcpts
            End Get
            Set(ByVal value As SMTPRcptCollection)
                _Rcpts = value
            End Set
        End Property

        Public Property Rcpts(ByVal Index As Integer) As SMTPRcpt
            Get
                Return _Rcpts.Item(Index)
            End Get
            Set(ByVal value As SMTPRcpt)
                _Rcpts.Item(Index) = value
            End Set
        End Property

        ''' <summary>
        ''' SMTPServer objects are tried in list order. A later server is used only when connecting
        ''' to the previous one fails.
        ''' </summary>
        Private _SMTPServers As ArrayList
        Public Property SMTPServers() As ArrayList
            Get
                Return _SMTPServers
            End Get
            Set(ByVal value As ArrayList)
                _SMTPServers = value
            End Set
        End Property

        Public ReadOnly Property CurrentProgress() As SMTP.SendProgress
            Get
                Return Me.curProgress
            End Get
        End Property

        ''' <summary>
        ''' Number of recipients the server accepted in the last send; every whole-send failure
        ''' resets it to 0.
        ''' </summary>
        Public ReadOnly Property RcptOK() As Integer
            Get
                Return Me._RcptOk
            End Get
        End Property

        Private _From As Address
        Public Property From() As Address
            Get
                Return _From
            End Get
            Set(ByVal value As Address)
                _From = value
            End Set
        End Property
        Private _LogFile As String
        Public Property LogFile() As String
            Get
                Return _LogFile
            End Get
            Set(ByVal value As String)
                _LogFile = value
            End Set
        End Property
        Private _MessageFile As String
        Public Property MessageFile() As String
            Get
                Return _MessageFile
            End Get
            Set(ByVal value As String)
                _MessageFile = value
            End Set
        End Property
        Private _HELODomain As String = "localhost"
        Public Property HELODomain() As String
            Get
                Return _HELODomain
            End Get
            Set(ByVal value As String)
                _HELODomain = value
            End Set
        End Property

        ''' <summary>
        ''' The lists and From are created here, so they are not Nothing unless a caller replaces
        ''' them.
        ''' </summary>
        Sub New()
            Me._SMTPServers = New ArrayList
            Me._From = New Address
            Me._Rcpts = New SMTPRcptCollection
        End Sub


        ''' <summary>
        ''' An empty or Nothing LogFile turns logging off. The lock on the type object serialises
        ''' appends from every SMTP instance.
        ''' </summary>
        Private Sub WriteLog(ByVal Msg As String)
            If Me._LogFile = "" Then Exit Sub
            Dim fp As System.IO.StreamWriter
            SyncLock GetType(SMTP)
                fp = New System.IO.StreamWriter(Me._LogFile, True)
                fp.WriteLine(Now.ToString() + " " + Msg)
                fp.Close()
                fp = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' curProgress is set before the event is raised, so handlers reading CurrentProgress see
        ''' the new step.
        ''' </summary>
        Private Sub ProgressChange(ByVal Progress As SMTP.SendProgress)
            Me.curProgress = Progress
            RaiseEvent StatusChanged(Progress)
        End Sub
        Dim _sckMail As System.Net.Sockets.TcpClient
        Dim curProgress As SMTP.SendProgress
        Private _RcptOk As Integer

        ''' <summary>
        ''' timeout is in seconds and limits how long Send2 waits without receiving a complete reply
        ''' line.
        ''' </summary>
        Public Sub AddSMTPServer(ByVal Host As String, _
            Optional ByVal Port As Integer = 25, _
            Optional ByVal timeout As Integer = 10, _
            Optional ByVal Authmode As SMTPServer.AuthModeEnum = SMTPServer.AuthModeEnum.None, _
            Optional ByVal Account As String = "", _
            Optional ByVal Password As String = "")
            Dim server As New SMTPServer
            server.Name = Host
            server.Port = Port
            server.Timeout = timeout
            server.AuthMode = Authmode
            server.Account = Account
            server.Password = Password

            Me._SMTPServers.Add(server)
        End Sub

        ''' <summary>
        ''' Exceptions from Send2 are logged and swallowed, so the caller learns the outcome only
        ''' from Rcpts and RcptOK.
        ''' </summary>
        Public Sub Send(Optional ByVal File As String = "")

            Try

                Send2(File)

            Catch er As Exception
                WriteLog("Exception: " + er.Message)
            Finally
                WriteLog("Dispose")
            End Try
        End Sub

        ''' <summary>
        ''' Used when a failure is not tied to one recipient. Every entry gets the same message and
        ''' fatal flag, and the accepted count drops to 0.
        ''' </summary>
        Private Sub AllFailed(ByVal strErr As String, ByVal FatalError As Boolean)
            Me._RcptOk = 0
            Dim I As Integer
            For I = 0 To _Rcpts.Count - 1
                _Rcpts(I).Success = False
                _Rcpts(I).Message = strErr
                _Rcpts(I).FatalError = FatalError
            Next
        End Sub

        ''' <summary>
        ''' A non-empty File replaces MessageFile before sending.
        ''' </summary>
        Public Sub Send2(Optional ByVal File As String = "")

            Dim _counter As Integer
            Dim TotalSent As Long
            ' Replies are read in 512-byte pieces. A line split across reads is rebuilt through
            ' LastResponse.
            Dim myBytes(511) As Byte
            Dim ServerIndex As Integer = 0
            If File <> "" Then
                _MessageFile = File
            End If
            Dim errMsg As String = ""
            Dim LastResponse As String
            Dim Response As String
            _RcptOk = 0
' Target for failover to the next server after a connect failure.
ReSend:
            ' ServerIndex is the index of the server being tried. An empty server list throws
            ' here, outside the handlers below, and Send only logs it.
            Dim currentServer As SMTPServer = _SMTPServers(ServerIndex)

            ' A fresh client is made for each connection attempt.
            _sckMail = New System.Net.Sockets.TcpClient

            ProgressChange(SMTP.SendProgress.Connecting)
            WriteLog("C: connect to " & currentServer.Name & ":" & currentServer.Port)
            Try
                _sckMail.Connect(currentServer.Name, currentServer.Port)
            Catch er As Exception
                ' With three servers, failures at index 0 and 1 move on to 1 and 2. A failure at 2
                ' marks every recipient failed with a message naming the last server.
                If ServerIndex < _SMTPServers.Count - 1 Then
                    ServerIndex += 1
                    GoTo ReSend
                Else
                    errMsg = "Connect to " + currentServer.Name + " failed"
                    AllFailed(errMsg, False)
                    Exit Sub
                End If
            End Try
            RaiseEvent ProtocolLog("Connected " & currentServer.Name & ":" & currentServer.Port & " " & Now)
            ProgressChange(SMTP.SendProgress.Connected)
            WriteLog("C: connected " & currentServer.Name & ":" & currentServer.Port)
            Try
                ' TimeOld is the time the last complete line arrived, and the idle timeout is
                ' measured from it.
                Dim TimeOld As DateTime = Now
                LastResponse = ""
                WriteLog("Begin Loop")
                Dim Av As Integer
                Do While True
                    ' Poll takes microseconds, so Timeout 10 waits 10,000 microseconds per poll.
                    ' The seconds limit is checked separately at the bottom of the loop.
                    If _sckMail.Client.Poll(currentServer.Timeout * 1000, System.Net.Sockets.SelectMode.SelectRead) Then
                        ' A socket that is readable but has no bytes available means the server
                        ' closed the connection.
                        If _sckMail.Client.Available > 0 Then
                            Array.Clear(myBytes, 0, myBytes.Length)
                            Av = _sckMail.GetStream().Read(myBytes, 0, myBytes.Length)
                            Response = System.Text.Encoding.Default.GetString(myBytes, 0, Av)
                            Response = LastResponse + Response
                            ' The last piece after the final CRLF is incomplete (empty if the data
                            ' ended in CRLF) and is carried into the next read. For example, "250
                            ' OK" CRLF "220-" gives "250 OK" to process and "220-" to keep.
                            Dim myArr As String() = Split(Response, ControlChars.CrLf)
                            LastResponse = myArr(UBound(myArr))
                            Dim I As Integer
                            For I = 0 To UBound(myArr) - 1
                                Dim strResponse As String = myArr(I)
                                WriteLog("S: " + strResponse)
                                RaiseEvent ProtocolLog(strResponse)
                                Dim Code As String
                                ' A line with "-" in the fourth place continues a multi-line reply
                                ' and is skipped, so only the final line drives the state.
                                ' "250-SIZE" is skipped and "250 HELP" gives code 250.
                                If strResponse.Length <= 3 Then
                                    Code = strResponse
                                Else
                                    If strResponse.Substring(3, 1) = "-" Then Continue For
                                    Code = strResponse.Substring(0, 3)
                                End If
                                ' Both are cleared for each line. A non-empty Response after the
                                ' Select is sent as the next command, and a non-empty errMsg ends
                                ' the loop.
                                errMsg = ""
                                Response = ""
                                Select Case curProgress
                                    Case SMTP.SendProgress.Connected
                                        If Code = "220" Then
                                            ' AuthLogin needs EHLO, so it is sent directly; other
                                            ' modes start with HELO.
                                            If currentServer.AuthMode = SMTPServer.AuthModeEnum.AuthLogin Then
                                                Response = "EHLO " + _HELODomain
                                                ProgressChange(SMTP.SendProgress.EHLO)
                                            Else
                                                Response = "HELO " + _HELODomain
                                                ProgressChange(SMTP.SendProgress.HELO)
                                            End If
                                        Else
                                            errMsg = strResponse
                                            AllFailed(errMsg, False)
                                        End If
                                    ' A rejected HELO is retried as EHLO rather than failing.
                                    Case SMTP.SendProgress.HELO
                                        If Code = "250" Then
                                            Response = "MAIL FROM: <" + _From.Email + ">"
                                            ProgressChange(SMTP.SendProgress.MailFrom)
                                        Else
                                            Response = "EHLO " + _HELODomain
                                            ProgressChange(SMTP.SendProgress.EHLO)
                                        End If
                                    Case SMTP.SendProgress.EHLO
                                        If Code = "250" Then
                                            ' This branch is reached through the HELO fallback
                                            ' when no authentication is set, and goes straight to
                                            ' MAIL FROM.
                                            If currentServer.AuthMode = SMTPServer.AuthModeEnum.None Then
                                                Response = "MAIL FROM: <" + _From.Email + ">"
                                                ProgressChange(SMTP.SendProgress.MailFrom)
                                            Else
                                                Response = "AUTH LOGIN"
                                                ProgressChange(SMTP.SendProgress.Auth)
                                            End If
                                        Else
                                            errMsg = strResponse
                                            AllFailed(errMsg, False)
                                        End If
                                    Case SMTP.SendProgress.Auth
                                        If Code = "334" Then
                                            ' The account is sent base64-encoded from the
                                            ' default-encoding bytes in answer to the 334 prompt.
                                            Response = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(currentServer.Account))
                                            ProgressChange(SMTP.SendProgress.Username)
                                        Else
                                            errMsg = strResponse
                                            AllFailed(errMsg, False)
                                        End If
                                    Case SMTP.SendProgress.Username
                                        If Code = "334" Then
                                            ' An empty password is sent as an empty line right
                                            ' here. Response stays empty, so nothing further is
                                            ' sent for this reply.
                                            If String.IsNullOrEmpty(currentServer.Password) Then
                                                SendCommand("")
                                                Response = ""
                                            Else
                                                Response = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(currentServer.Password))
                                            End If
                                            ProgressChange(SMTP.SendProgress.Password)
                                        Else
                                            errMsg = strResponse
                                            AllFailed(errMsg, False)
                                        End If
                                    Case SMTP.SendProgress.Password
                                        If Code = "235" Then
                                            Response = "MAIL FROM: <" + _From.Email + ">"
                                            ProgressChange(SMTP.SendProgress.MailFrom)
                                        Else
                                            errMsg = strResponse
                                            AllFailed(errMsg, False)
                                        End If
                                    Case SMTP.SendProgress.MailFrom
                                        If Code = "250" Then
                                            ' _counter counts RCPT TO commands sent, so
                                            ' _Rcpts(_counter - 1) is the recipient the current
                                            ' reply is about. An empty Rcpts throws here, and the
                                            ' outer Catch fails the send.
                                            Response = "RCPT TO: <" + _Rcpts(0).Address + ">"
                                            _counter = 1
                                            ProgressChange(SMTP.SendProgress.Rcpt)
                                        Else
                                            errMsg = strResponse
                                            AllFailed(errMsg, False)
                                        End If
                                    Case SMTP.SendProgress.Rcpt
                                        ' With three recipients where the second gets 550: the
                                        ' first 250 sends RCPT 2, the 550 marks it fatal and sends
                                        ' RCPT 3, and that 250 makes RcptOk 2 with _counter 3
                                        ' equal to Count, so DATA follows.
                                        If Code = "250" Or Code = "251" Then
                                            _Rcpts(_counter - 1).Success = True
                                            _RcptOk += 1
                                            If _counter < _Rcpts.Count Then
                                                Response = "RCPT TO: <" + _Rcpts(_counter).Address + ">"
                                                _counter += 1
                                            Else
                                                Response = "DATA"
                                                ProgressChange(SMTP.SendProgress.Data)
                                            End If
                                        Else
                                            With _Rcpts(_counter - 1)
                                                .Success = False
                                                .Message = strResponse
                                                If Code.Substring(0, 1) = "5" Then
                                                    .FatalError = True
                                                Else
                                                    .FatalError = False
                                                End If
                                            End With
                                            If _counter < _Rcpts.Count Then
                                                Response = "RCPT TO: <" + _Rcpts(_counter).Address + ">"
                                                _counter += 1
                                            ElseIf _RcptOk >= 1 Then
                                                Response = "DATA"
                                                ProgressChange(SMTP.SendProgress.Data)
                                            Else
                                                ' Nobody was accepted. The loop ends without
                                                ' AllFailed, so each recipient keeps its own
                                                ' rejection message.
                                                errMsg = "SMTP Error, RCPT TO: " + strResponse
                                            End If
                                        End If
                                    Case SMTP.SendProgress.Data
                                        If Code = "354" Then
                                            ProgressChange(SMTP.SendProgress.BeginData)
                                            Try
                                                ' The file is sent as the message body, with a dot
                                                ' doubled at the start of each line. It must already
                                                ' be a complete message.
                                                Using fs As System.IO.FileStream = New System.IO.FileStream(_MessageFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                                                    ' The chunk size is read once here and may change
                                                    ' inside the loop.
                                                    Dim buffer(_SendBuffer - 1) As Byte
                                                    Dim StartTime As DateTime = Now
                                                    Dim ReadLen As Integer
                                                    Dim Seconds As Integer
                                                    ' LineStart is carried across chunks through
                                                    ' DotStuff's ByRef argument. A dot right after a
                                                    ' newline that ended the previous chunk is still
                                                    ' doubled.
                                                    Dim LineStart As Boolean = True
                                                    While fs.Position < fs.Length
                                                        ReadLen = fs.Read(buffer, 0, buffer.Length)
                                                        If ReadLen = 0 Then Exit While
                                                        Dim Stuffed() As Byte = DotStuff(buffer, ReadLen, LineStart)
                                                        _sckMail.GetStream().Write(Stuffed, 0, Stuffed.Length)
                                                        If Not _FixSendBuffer Then
                                                            ' After more than one second, the chunk becomes the
                                                            ' average rate so far. For example, 300,000 bytes in
                                                            ' 3 seconds gives a 100,000-byte buffer.
                                                            Seconds = CInt(DateDiff(DateInterval.Second, StartTime, Now))
                                                            If Seconds > 1 Then
                                                                _SendBuffer = CInt(TotalSent / Seconds)
                                                                ReDim buffer(_SendBuffer - 1)
                                                            End If
                                                        End If
                                                        TotalSent += ReadLen
                                                        RaiseEvent Sending(TotalSent, fs.Length)
                                                    End While
                                                    fs.Close()
                                                End Using
                                                ' Together with SendCommand's own CRLF this sends
                                                ' CRLF "." CRLF. The leading CRLF keeps the dot on
                                                ' its own line even if the file lacks a final
                                                ' newline.
                                                SendCommand(ControlChars.CrLf + ".")
                                                Response = ""
                                            Catch ex As Exception
                                                ' The rethrown exception reaches the outer Catch,
                                                ' which fails every recipient.
                                                Throw New Exception(ex.Message)
                                            End Try
                                            ' The Send step waits for the server's verdict on the
                                            ' whole message.
                                            ProgressChange(SMTP.SendProgress.Send)
                                        Else
                                            errMsg = strResponse
                                            _RcptOk = 0
                                            AllFailed(errMsg, False)
                                        End If
                                    Case SMTP.SendProgress.Send
                                        If Code = "250" Then
                                            Response = "QUIT"
                                            ProgressChange(SMTP.SendProgress.Quit)
                                        Else
                                            ' After the message: a 4xx reply is transient, a 5xx
                                            ' reply is permanent, and a non-numeric code counts as
                                            ' permanent.
                                            Dim Fatal As Boolean
                                            If IsNumeric(Code) Then
                                                Select Case CInt(Code.Substring(0, 1))
                                                    Case 4
                                                        Fatal = False
                                                    Case 5
                                                        Fatal = True
                                                    Case Else
                                                        Fatal = False
                                                End Select
                                            Else
                                                Fatal = True
                                            End If
                                            errMsg = "SMTP Error: " + strResponse
                                            _RcptOk = 0
                                            AllFailed(errMsg, Fatal)
                                        End If
                                    ' Any reply to QUIT ends the loop. Only 221 keeps the
                                    ' recipient results; any other reply marks all recipients
                                    ' failed.
                                    Case SMTP.SendProgress.Quit
                                        If Code = "221" Then
                                            _sckMail.Close()
                                        Else
                                            errMsg = strResponse
                                            Dim QuitFatal As Boolean
                                            If IsNumeric(Code) Then
                                                Select Case CInt(Code.Substring(0, 1))
                                                    Case 4
                                                        QuitFatal = False
                                                    Case 5
                                                        QuitFatal = True
                                                    Case Else
                                                        QuitFatal = False
                                                End Select
                                            Else
                                                QuitFatal = True
                                            End If
                                            _RcptOk = 0
                                            AllFailed(errMsg, QuitFatal)
                                        End If
                                        Exit Do
                                End Select
                                ' An error stops processing at once, and lines still left from
                                ' this read are dropped.
                                If errMsg <> "" Then Exit Do
                                If Response <> "" Then
                                    SendCommand(Response)
                                End If
                            Next
                            ' The timer is reset only when this read completed at least one line.
                            If UBound(myArr) <> 0 Then
                                TimeOld = Now
                            End If
                        Else
                            WriteLog("Avariable=0")
                            errMsg = "server closed"
                            ProgressChange(SMTP.SendProgress.Closed)
                            Me._RcptOk = 0
                            AllFailed(errMsg, False)
                            GoTo Finally1
                        End If
                    Else
                        ' Nothing to read yet, so the thread yields briefly before polling again.
                        System.Threading.Thread.Sleep(10)
                    End If
                    ' With Timeout 10, ten seconds with no complete reply line fails every
                    ' recipient, and the message includes the step reached.
                    If DateDiff(DateInterval.Second, TimeOld, Now) >= currentServer.Timeout Then
                        WriteLog("timeout")
                        errMsg = "server response timeout/" + DateDiff(DateInterval.Second, TimeOld, Now).ToString + "-" + currentServer.Timeout.ToString + "s/" + curProgress.ToString
                        ProgressChange(SMTP.SendProgress.Closed)
                        Me._RcptOk = 0
                        AllFailed(errMsg, False)
                        GoTo Finally1
                    End If
                Loop
            Catch er As Exception
                ' Catches socket, file and indexing exceptions raised anywhere in the
                ' conversation. The message names the step that was reached.
                WriteLog("SocketError: (" + curProgress.ToString + ")" + er.Message + "/" + er.StackTrace)
                errMsg = "Socket Error: (" + curProgress.ToString + ")" + er.Message
                Me._RcptOk = 0
                AllFailed(errMsg, False)
            Finally
            End Try
' Reached by GoTo, after the Catch and after a normal exit from the loop, so the client is always
' closed and cleared.
Finally1:
            If _sckMail IsNot Nothing Then _sckMail.Close()
            _sckMail = Nothing
        End Sub

        ''' <summary>
        ''' Doubles a "." that begins a line, so that no line of the message ends DATA.
        ''' </summary>
        Private Shared Function DotStuff(ByVal Data() As Byte, ByVal Length As Integer, ByRef LineStart As Boolean) As Byte()
            ' Byte 10 is a line feed and byte 46 a dot; the stream grows past its initial size
            ' when needed. For example, "a" LF ".b" becomes "a" LF "..b".
            Dim r As New System.IO.MemoryStream(Length + 16)
            For i As Integer = 0 To Length - 1
                If LineStart AndAlso Data(i) = 46 Then r.WriteByte(46)
                r.WriteByte(Data(i))
                LineStart = (Data(i) = 10)
            Next
            Return r.ToArray()
        End Function


        ''' <summary>
        ''' Each command gets CRLF appended, is encoded with the default encoding, written to the
        ''' open connection, then logged and raised through ProtocolLog.
        ''' </summary>
        Private Sub SendCommand(ByVal Cmd As String)
            Dim bytes() As Byte = System.Text.Encoding.Default.GetBytes(Cmd + ControlChars.CrLf)
            _sckMail.GetStream().Write(bytes, 0, bytes.Length)
            WriteLog("C: " + Cmd)
            RaiseEvent ProtocolLog(Cmd)
        End Sub
    End Class
End Namespace
