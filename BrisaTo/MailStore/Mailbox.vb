' Delivers one parsed message into a local recipient's mail store and runs the recipient's side
' effects. Save picks the target folder (trash, the result of the recipient's filter rules, or
' folder 0), runs rule and account forwarding, auto-replies and bounces, checks quota, then calls
' SaveMail, which creates the database record and writes <id>.eml under the recipient's folder
' directory. Replies and bounces are built as temporary .eml files by the Create* helpers. They
' are delivered through a nested Mailbox when the sender Id is positive, or through ExMail when it
' is 0. Nested deliveries carry the originating user in SourceUserID and a non-ordinary Type,
' which stops them from triggering further side effects.
Imports System.IO
Imports BrisaTo.Config
Imports BrisaTo.DB
Imports BrisaTo.DB.BrisatoMail
Imports BrisaTo.Fun.[Global]
Imports BrisaTo.Mime
Imports BrisaTo.Log
Namespace MailStore
    Public Class Mailbox
#Region "Members"
        Private mFrom As BrisatoUser
        Private mRCPT As BrisatoUser
        Private mMessage As BrisaTo.Mime.MimeParser
        Private mMessageFile As String
        ''' <summary>
        ''' Folder number handed to SaveMail; 0 is the inbox and -65535 from the filter means
        ''' discard. It starts at 0, so if CheckRule throws the mail lands in folder 0.
        ''' </summary>
        Private mSaveToFolder As Long
        Private mCheckRule As Boolean
        ''' <summary>
        ''' Id of the user whose delivery spawned this one, 0 for mail arriving from outside. Save
        ''' refuses delivery when it equals the recipient's Id, so a forward or reply never lands
        ''' back in the originating mailbox.
        ''' </summary>
        Private mSourceUserID As Long
        Private mLogWriter As LogWriter
        Private mCharset As String = "UTF-8"
        ''' <summary>
        ''' Stays Unknow (0) until Type is set. Every side effect in this class runs only for
        ''' Noraml, so an instance whose Type was never set goes to folder 0 with no rules,
        ''' forwards, bounces or auto-replies.
        ''' </summary>
        Private mMailType As MailType
        Private mConfig As BrisaTo.Config.SMTP
        ''' <summary>
        ''' Values are written as numbers into the SaveMail log line, so changing them changes the
        ''' log output.
        ''' </summary>
        Enum MailType
            Unknow = 0
            Noraml = 5
            Forward = 1
            AutoReply = 2
            [Return] = 3
            System = 4
        End Enum
        Public Property Type() As MailType
            Get
                Return mMailType
            End Get
            Set(ByVal Value As MailType)
                mMailType = Value
            End Set
        End Property
        Private mIsTrash As Boolean
        Private mExchangeTo As String
        ''' <summary>
        ''' Exposed as String but stored as Long: the setter converts with CLng, so non-numeric text
        ''' throws, and the getter returns the number as text.
        ''' </summary>
        Public Property SourceUserID() As String
            Get
                Return mSourceUserID
            End Get
            Set(ByVal Value As String)
                mSourceUserID = CLng(Value)
            End Set
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' IsTrash skips filtering and forwarding entirely, stores into SysFolders.Trash, and
        ''' suppresses bounces and auto-replies.
        ''' </summary>
        Public Sub New(ByVal From As BrisatoUser, ByVal RCPT As BrisatoUser, ByVal MessageFile As String, ByVal Message As BrisaTo.Mime.MimeParser, ByVal LogWriter As LogWriter, ByVal CheckRule As Boolean, ByVal Config As BrisaTo.Config.SMTP, Optional ByVal IsTrash As Boolean = False)
            mFrom = From
            mRCPT = RCPT
            mLogWriter = LogWriter
            mCheckRule = CheckRule
            mMessageFile = MessageFile
            mMessage = Message
            mConfig = Config
            mIsTrash = IsTrash
        End Sub
#End Region

#Region "NonShared"
        ''' <summary>
        ''' Returns -255 when the message is deliberately not stored (loop guard, filter discard, or
        ''' forward without a local copy), 4 when quota is exceeded, otherwise SaveMail's code.
        ''' Forwards and rule replies run before the quota check, so they go out even when the local
        ''' copy is then refused.
        ''' </summary>
        Public Function Save() As Integer
            If mSourceUserID = mRCPT.Id Then
                mLogWriter.AddLog(Log.LogType.APP, "sourceuserid is same as rcpt userid/" & mSourceUserID)
                Return -255
            End If
            Dim i As Integer
            If mIsTrash Then
                mSaveToFolder = SysFolders.Trash
            Else
                If mMailType = MailType.Noraml Then
                    ' The folder comes from CheckRule; the reply texts, forward targets and return
                    ' request are read from the filter afterwards.
                    Dim Filter As New BrisaTo.Filter.Filter(mRCPT, mMessage, mLogWriter, 1)
                    Try
                        mSaveToFolder = Filter.CheckRule()
                        For i = 0 To Filter.RelyTexts.Count - 1
                            ' %SUBJECT% and %FROMNAME% in each rule reply text become the incoming
                            ' subject and sender name.
                            AutoReply(CStr(Filter.RelyTexts(i)).Replace("%SUBJECT%", mMessage.Subject).Replace("%FROMNAME%", mMessage.From.Name))
                        Next
                        For i = 0 To Filter.Forwards.Count - 1
                            ForwardMail(Filter.Forwards(i))
                        Next
                        ' A rule-requested bounce has %USER%, %DOMAIN% and %EMAIL% filled from the
                        ' recipient before it is sent.
                        If Filter.Return Then ReturnMail(Filter.ReturnMessage.Replace("%USER%", mRCPT.User).Replace("%DOMAIN%", mRCPT.Domain).Replace("%EMAIL%", mRCPT.Email))
                        ' -65535 means discard: replies, forwards and the bounce above have
                        ' already been sent, but nothing is stored.
                        If mSaveToFolder = -65535 Then Return -255
                    Catch ex As Exception
                        mLogWriter.AddLog(Log.LogType.ERR, "Check Rule: " & ex.Message & "/" & ex.StackTrace)
                    End Try
                Else
                    ' Forwarded, returned, auto-reply and system mail skips the rules and goes to
                    ' the inbox.
                    mSaveToFolder = 0
                End If
                ' Account forwarding is checked for every mail type. ForwardMail sends nothing for
                ' non-ordinary mail, so only ordinary mail drops the local copy when SaveForward is
                ' False.
                If mRCPT.Forward <> "" And mRCPT.Enable_Forward Then
                    ForwardMail(mRCPT.Forward)
                    If Not mRCPT.SaveForward And mMailType = MailType.Noraml Then Return -255
                Else

                End If
            End If
            ' Quota example: Size 100000, Used 95000 and a 6000-byte message give 5000 < 6000, so
            ' the sender gets a "space is full" bounce and 4 is returned. The header added below
            ' is not counted in this check.
            If mRCPT.Size - mRCPT.Used < mMessage.Size Then
                mLogWriter.AddLog(Log.LogType.APP, "space is not enough/" & mRCPT.Addr)
                If Not mIsTrash Then ReturnMail("space is full")
                Return 4
            End If
            Dim ErrStr As String
            ' Prepended to the stored file, and SaveMail adds its length to the recorded size.
            Dim strHeader As String = "Delivered-To: <" & mRCPT.Addr & ">" & vbCrLf & "Return-Path: <" & mFrom.Addr & ">"
            ErrStr = ""
            Dim intRet As Integer
            intRet = SaveMail(mMessage, mRCPT, mSaveToFolder, ErrStr, strHeader)
            If intRet = 0 Then
                mLogWriter.AddLog(Log.LogType.APP, "SaveMail: " & mFrom.Addr & "->" & mRCPT.Addr & "/" & mMailType & "/" & mSourceUserID & "/" & mSaveToFolder)
            Else
                mLogWriter.AddLog(Log.LogType.ERR, ErrStr)
                ' A store failure bounces to the sender with the numeric code, unless this is a
                ' trash delivery.
                If Not mIsTrash Then ReturnMail("server error. please try later. error code: " & intRet)
            End If
            ' The account auto-reply runs after storing whatever intRet was; AutoReply itself
            ' skips non-ordinary mail and the system sender.
            If mRCPT.Auto_Reply And Not mIsTrash Then AutoReply(mRCPT.Reply_Text)
            Return intRet
        End Function
#End Region

#Region "Shared Functions"
        ''' <summary>
        ''' Builds a bounce from the configured template with the original message file attached,
        ''' sent from the mailer daemon at the recipient's domain to the sender. It is skipped for
        ''' non-ordinary mail and for senders with a negative Id, which includes the system user
        ''' created here (Id -1), so a bounce never bounces.
        ''' </summary>
        Private Sub ReturnMail(ByVal ErrorMsg As String)
            If mMailType <> MailType.Noraml Then
                Exit Sub
            End If
            If (mFrom.Id < 0) Then
                Exit Sub
            End If
            Dim System As BrisatoUser = New BrisatoUser
            System.Id = -1
            System.Addr = mConfig.MAILER_DAEMON & "@" & Fun.Global.GetDomain(mRCPT.UseAddress)
            Dim ReturnMessage As String = CreateReturnMessage(mConfig.ReturnMsgSubject, mConfig.ReturnTemplet, mRCPT.UseAddress & ": " & ErrorMsg, Fun.Global.GetDomain(mRCPT.UseAddress), mFrom.Addr, mMessageFile, mConfig.MAILER_DAEMON, mCharset)
            Try
                ' Sender Id 0 goes out through ExMail. A positive Id is delivered locally as a
                ' nested Mailbox of type Return, which cannot bounce or reply again.
                If mFrom.Id = 0 Then
                    Dim al As New ArrayList
                    al.Add(mFrom.Addr)
                    Dim Mail As ExMail
                    Mail = New ExMail(System, ReturnMessage, False, al)
                    Mail.Save()
                Else
                    Dim Objmail As New Mailbox(System, mFrom, ReturnMessage, New MimeParser(ReturnMessage), _
                            mLogWriter, 1, _
                            mConfig, 0)
                    ' The chain keeps the first originating user: a top-level delivery passes its
                    ' own recipient, a nested one passes its inherited source.
                    If mSourceUserID = 0 Then
                        Objmail.SourceUserID = mRCPT.Id
                    Else
                        Objmail.SourceUserID = mSourceUserID
                    End If
                    Objmail.Type = MailType.Return
                    Objmail.Save()
                End If
            Catch ex As Exception
                mLogWriter.AddLog(Log.LogType.ERR, "Return mail failed: " & ex.Message & "/" & ex.StackTrace)
            Finally
                ' The temporary bounce file is removed whether or not sending worked; a failed
                ' delete is ignored.
                Try
                    IO.File.Delete(ReturnMessage)
                Catch ex As Exception

                End Try

            End Try
        End Sub

        ''' <summary>
        ''' Forwards the original file unchanged. An address for which IsLocal is true gets a nested
        ''' delivery of type Forward with the current recipient as sender; any other goes out
        ''' through ExMail. Only ordinary mail is forwarded, so a forwarded copy is never forwarded
        ''' again.
        ''' </summary>
        Private Sub ForwardMail(ByVal Address As String)
            If mMailType <> MailType.Noraml Then
                Exit Sub
            End If
            If IsLocal(Address) Then
                Dim Objmail As New Mailbox(mRCPT, New BrisatoUser(Address), mMessageFile, mMessage, _
                      mLogWriter, 1, mConfig, 0)
                If mSourceUserID = 0 Then
                    Objmail.SourceUserID = mRCPT.Id
                Else
                    Objmail.SourceUserID = mSourceUserID
                End If
                Objmail.Type = MailType.Forward
                Objmail.Save()
            Else
                Dim al As New ArrayList
                al.Add(Address)
                Dim Mail As ExMail
                Mail = New ExMail(mRCPT, mMessageFile, False, al)
                Mail.Save()
            End If
        End Sub

        ''' <summary>
        ''' Exits for the system sender (Id -1) and for non-ordinary mail, so bounces, forwards and
        ''' replies never draw a reply. The reply goes from the recipient's identity back to the
        ''' sender.
        ''' </summary>
        Private Sub AutoReply(ByVal ReplyText As String)
            If mFrom.Id = -1 Then
                Exit Sub
            End If

            If mMailType <> MailType.Noraml Then
                Exit Sub
            End If
            Dim ReplyMessage As String
            ReplyMessage = CreateAutoReplyMessage(ReplyText, mRCPT.Name, mRCPT.UseAddress, mFrom.Addr, mRCPT.Addr & "'s auto reply: " & mMessage.Subject, mCharset)
            Try
                If mFrom.Id = 0 Then
                    Dim al As New ArrayList
                    al.Add(mFrom.Addr)
                    Dim Mail As ExMail
                    Mail = New ExMail(mRCPT, ReplyMessage, False, al)
                    Mail.Save()
                Else
                    Dim Objmail As New Mailbox(mRCPT, mFrom, ReplyMessage, New MimeParser(ReplyMessage), _
                           mLogWriter, 1, mConfig, 0)
                    If mSourceUserID = 0 Then
                        Objmail.SourceUserID = mRCPT.Id
                    Else
                        Objmail.SourceUserID = mSourceUserID
                    End If
                    Objmail.Type = MailType.AutoReply
                    Objmail.Save()
                End If
            Catch ex As Exception
                mLogWriter.AddLog(Log.LogType.ERR, "auto reply error: " & ex.Message & "/" & ex.StackTrace)
            Finally
                ' Unlike ReturnMail, a failure deleting the temp file here is not caught and
                ' reaches the caller.
                IO.File.Delete(ReplyMessage)
            End Try
        End Sub
        ''' <summary>
        ''' For folder 0, DeleteMail is told IsInbox (tblMail). Returns 0 ok, 1 when the record could not
        ''' be created, 2 when the write reported failure (the record is then removed), 3 when the
        ''' user folder is missing, and 5 when writing threw.
        ''' </summary>
        Public Shared Function SaveMail(ByVal Message As BrisaTo.Mime.MimeParser, ByVal Rcpt As BrisatoUser, ByVal Folder As Long, ByRef Err As String, Optional ByVal Header As String = "") As Integer
            Dim IsInbox As Boolean
            IsInbox = (Folder = 0)
            If Not System.IO.Directory.Exists(Rcpt.Path) Then
                Err = "user folder is not existed/" & Rcpt.Path
                Return 3
            End If
            ' Each folder number is a subdirectory of the user's path, created on demand.
            If Not System.IO.Directory.Exists(Rcpt.Path & "\" & Folder) Then
                System.IO.Directory.CreateDirectory(Rcpt.Path & "\" & Folder)
            End If
            Dim MailID As Long
            Dim lngMailSize As Long
            ' The recorded size includes the header and its CRLF, so it matches the file written;
            ' a 1000-byte message with no header is recorded as 1000.
            lngMailSize = Message.Size + IIf(Header = "", 0, StrSize(Header & vbCrLf))
            Try
                ' The record is created first because its id names the .eml file.
                MailID = NewMail(Rcpt.Id, lngMailSize, Folder, Message.Subject, Message.From.Name, _
                    Message.From.Email, Not Message.Attachments.Count = 0)
            Catch ex As Exception
                Err = "NewMail failed: " & ex.Message
                Return 1
            End Try
            Try
                If SaveMailToFile(Message, Rcpt.Path & "\" & Folder & "\" & MailID.ToString & ".eml", Header) Then
                    ' The user's used-space counter grows only after the file was written.
                    UpdateUserSize(Rcpt.Id, lngMailSize)
                    Return 0
                Else
                    DeleteMail(MailID, IsInbox)
                    Return 2
                End If
            Catch ex As Exception
                Err = "Save mail to file failed: " & ex.Message & "/" & ex.StackTrace
                Return 5
            End Try
        End Function
        ''' <summary>
        ''' Overwrites any existing file. Header text is encoded with the system default code page
        ''' and ends with CRLF before the message bytes, and only the first Size bytes of the
        ''' parser's buffer are written. Returns True on completion; failures surface as exceptions.
        ''' </summary>
        Public Shared Function SaveMailToFile(ByVal MessageFile As BrisaTo.Mime.MimeParser, ByVal Path As String, Optional ByVal Header As String = "") As Boolean
            Dim fs As FileStream
            fs = New FileStream(Path, FileMode.Create)
            If Header <> "" Then
                Dim s() As Byte = System.Text.Encoding.Default.GetBytes(Header & vbCrLf)
                fs.Write(s, 0, s.Length)
            End If
            fs.Write(MessageFile.MemoeyStream.ToArray, 0, MessageFile.Size)
            fs.Close()
            Return True
        End Function


        ''' <summary>
        ''' With a header, copies the source in 8 KB blocks after it, truncating any existing
        ''' target. Without one, File.Copy is used, which throws if the target already exists.
        ''' </summary>
        Public Shared Function SaveMailToFile(ByVal MessageFile As String, ByVal Path As String, Optional ByVal Header As String = "") As Boolean
            If Header <> "" Then
                Dim fso As FileStream = New FileStream(Path, FileMode.Create)
                Dim fsi As FileStream = New FileStream(MessageFile, FileMode.Open, FileAccess.Read)
                Dim s() As Byte = System.Text.Encoding.Default.GetBytes(Header & vbCrLf)
                Dim bReaded As Byte()
                fso.Write(s, 0, s.Length)
                ReDim bReaded(8191)
                Dim l As Integer
                While fsi.Position < fsi.Length
                    l = fsi.Read(bReaded, 0, 8192)
                    fso.Write(bReaded, 0, l)
                End While
                fso.Close()
                fsi.Close()
                fso = Nothing
                fsi = Nothing
            Else
                System.IO.File.Copy(MessageFile, Path)
            End If
            Return True
        End Function
        ''' <summary>
        ''' Writes a plain reply to a new temp .eml file and returns its path; the caller sends and
        ''' deletes it.
        ''' </summary>
        Public Shared Function CreateAutoReplyMessage(ByVal ReplyText As String, ByVal FromName As String, ByVal From As String, ByVal Rcpt As String, ByVal Subject As String, ByVal Charset As String) As String
            Dim TempFile As String
            TempFile = GetTempEmlFile("")
            Dim Message As New MIMEConstructor
            Dim add(0) As Address
            add(0) = New Address(Rcpt)
            With Message
                .Charset = Charset
                .From = New Address(FromName, From)
                .TO = add
                .Subject = Subject
                .Body = ReplyText

                Dim fs As FileStream
                fs = New FileStream(TempFile, FileMode.Create)
                Dim s() As Byte
                s = .ConstructBinaryMime.ToArray
                fs.Write(s, 0, s.Length)
                fs.Close()
            End With
            Return TempFile

        End Function
        ''' <summary>
        ''' Shorter overload: the message goes to From, and the daemon's domain is taken from From.
        ''' </summary>
        Public Shared Function CreateReturnMessage(ByVal Subject As String, ByVal Templet As String, ByVal strErr As String, ByVal From As String, ByVal OriginalFile As String, ByVal Mailer_Daemon As String, ByVal Charset As String) As String
            Return CreateReturnMessage(Subject, Templet, strErr, Fun.Global.GetDomain(From), From, OriginalFile, Mailer_Daemon, Charset)
        End Function
        ''' <summary>
        ''' Fills %ERR% and %DOMAIN% in the body and attaches the original file flagged as an
        ''' undelivered message. It returns the path of an R_-prefixed temp file for the caller to
        ''' send and delete.
        ''' </summary>
        Public Shared Function CreateReturnMessage(ByVal Subject As String, ByVal Templet As String, ByVal strErr As String, ByVal Domain As String, ByVal [To] As String, ByVal OriginalFile As String, ByVal Mailer_Daemon As String, ByVal Charset As String) As String
            Dim Message As New MIMEConstructor
            Dim TempFile As String
            With Message
                .Charset = Charset
                .From = New Address(Mailer_Daemon & "@" & Domain)
                .Subject = Subject
                Dim add(0) As Address
                add(0) = New Address([To])
                .TO = add
                .Body = Templet.Replace("%ERR%", strErr).Replace("%DOMAIN%", Domain)
                Dim f As New BrisaTo.Mime.Attachment(OriginalFile, True)
                .Attachments.Add(f)
                TempFile = GetTempEmlFile("R_")
                Dim fs As FileStream
                fs = New FileStream(TempFile, FileMode.Create)
                Dim s() As Byte
                s = .ConstructBinaryMime.ToArray
                fs.Write(s, 0, s.Length)
                fs.Close()
            End With
            Return TempFile
        End Function
        ''' <summary>
        ''' Delay warning back to From. It works like a bounce, but the template also fills
        ''' %PASSEDTIME%, %RECEIVETIME% and %GIVEUPTIME%.
        ''' </summary>
        Public Shared Function CreateWarningMessage(ByVal Subject As String, ByVal Templet As String, ByVal strErr As String, ByVal From As String, ByVal OriginalFile As String, ByVal Mailer_Daemon As String, ByVal Charset As String, ByVal strPassedTime As String, ByVal strReceiveTime As String, ByVal strGiveUpTime As String) As String
            Dim Message As New MIMEConstructor
            Dim TempFile As String
            With Message
                .Charset = Charset
                .From = New Address(Mailer_Daemon & Mid(From, InStr(From, "@")), Mailer_Daemon & "@" & Fun.Global.GetDomain(From))
                .Subject = Subject
                Dim add(0) As Address
                add(0) = New Address(From)
                .TO = add
                .Body = Templet.Replace("%ERR%", strErr).Replace("%DOMAIN%", Fun.Global.GetDomain(From)).Replace("%PASSEDTIME%", strPassedTime).Replace("%RECEIVETIME%", strReceiveTime).Replace("%GIVEUPTIME%", strGiveUpTime)
                Dim f As New BrisaTo.Mime.Attachment(OriginalFile, True)
                .Attachments.Add(f)
                TempFile = GetTempEmlFile("R_")
                Dim fs As FileStream
                fs = New FileStream(TempFile, FileMode.Create)
                Dim s() As Byte
                s = .ConstructBinaryMime.ToArray
                fs.Write(s, 0, s.Length)
                fs.Close()
            End With
            Return TempFile
        End Function
        ''' <summary>
        ''' Builds a virus notice addressed to every recipient of the scanned message, with the
        ''' scanned sender as From, and fills %VIRUSNAME%, %FROM% and %SUBJECT% in the template.
        ''' </summary>
        Public Shared Function CreateVirusMail(ByVal Templet As String, ByVal Message As BrisaTo.Mime.MimeParser, ByVal strVirus As String, ByVal Charset As String) As String
            Dim TempFile As String = GetTempEmlFile("")
            Dim MailMessage As New MIMEConstructor
            With MailMessage
                .Charset = Charset

                Dim From As String
                If Not Message.From Is Nothing Then
                    ' Sender is formatted as "Name" <email>, or left empty when the message has no
                    ' From.
                    From = """" & Message.From.Name & """ <" & Message.From.Email & ">"
                Else
                    From = ""
                End If
                ' Starts with one slot and grows by one per recipient; with no recipients that
                ' slot stays Nothing.
                Dim Adds(0) As Address
                If Not Message.To Is Nothing Then
                    For i As Integer = 0 To Message.To.Count - 1
                        If i > 0 Then
                            ReDim Preserve Adds(i)
                        End If
                        Adds(i) = New Address(Message.To(i).Name, Message.To(i).Email)
                    Next
                End If
                .From = New Address(From)
                .TO = Adds
                .Subject = "Found virus: " & Message.Subject
                .Body = Templet.Replace("%VIRUSNAME%", strVirus).Replace("%FROM%", From).Replace("%SUBJECT%", Message.Subject)
                Dim fs As FileStream
                fs = System.IO.File.Create(TempFile)
                Dim s() As Byte
                s = .ConstructBinaryMime.ToArray
                fs.Write(s, 0, s.Length)
                fs.Close()
                fs = Nothing
                Return TempFile
            End With
        End Function

#End Region
    End Class
End Namespace
