Imports System
Imports System.Collections.ArrayList

Namespace Filter
''' <summary>
''' Runs the system and domain rules against one message, then the user rules for inbound mail only,
''' and collects the resulting actions. Reply texts and forwards are appended and never cleared, so
''' use one instance per message and call CheckRule once.
''' </summary>
Public Class Filter
    Private mMessage As Mime.MimeParser
    Private mUser As BrisatoUser
    Private mSaveToFolder As Long
    Private mReplyTexts As ArrayList
    Private mForwards As ArrayList
    Private mRefuse As Boolean
    Private mLogWriter As LogWriter
    Private mInbound As Boolean
    Private mBounce As Boolean
    Private mSend As Boolean
    Private mReturn As Boolean = False
    Private mReturnMessage As String
    Public ReadOnly Property RelyTexts As ArrayList
        Get
            Return mReplyTexts
        End Get
    End Property
    Public ReadOnly Property Forwards As ArrayList
        Get
            Return mForwards
        End Get
    End Property
    Public ReadOnly Property [Return] As Boolean
        Get
            Return mReturn
        End Get
    End Property
    Public ReadOnly Property ReturnMessage As String
        Get
            Return mReturnMessage
        End Get
    End Property
    Public ReadOnly Property Bounce As Boolean
        Get
            Return mBounce
        End Get
    End Property
    Public ReadOnly Property Send As Boolean
        Get
            Return mSend
        End Get
    End Property
    Public ReadOnly Property SaveToFolder As Long
        Get
            Return mSaveToFolder
        End Get
    End Property
    Public ReadOnly Property Refuse As Boolean
        Get
            Return mRefuse
        End Get
    End Property
    Public Sub New(ByVal User As BrisatoUser, ByVal Message As Mime.MimeParser, ByVal LogWriter As LogWriter, ByVal Inbound As Boolean)
        Me.mMessage = Message
        Me.mUser = User
        Me.mLogWriter = LogWriter
        Me.mReplyTexts = New ArrayList
        Me.mForwards = New ArrayList
        Me.mInbound = Inbound
    End Sub
    Dim _MessageFrom As Address
    Dim _MessageReceivers As AddressCollection
    Dim _MessageAttachnames As ArrayList
    Dim _MessageSubject As String
    Dim _MessageBodytext As String
    Dim _MessageSender As String
    Dim _MessageLength As Long
    ''' <summary>
    ''' Returns the folder to file the message in. Returns -65535 (do not store) when any pass ended
    ''' with a non-zero result; callers then read Refuse, Bounce, Return and Forwards. -255 means no
    ''' rule chose a folder and becomes 0 at the end.
    ''' </summary>
    Public Function CheckRule() As Long
        Dim X As Integer
        Dim FolderID As Long
        Dim SysSaveTo As Long

        _MessageLength = mMessage.Size

        ' A message without From gets an empty name and email, so From rules are tested against ""
        ' instead of failing on Nothing.
        _MessageFrom = New Address
        If Not mMessage.From Is Nothing Then
            _MessageFrom.Name = mMessage.From.Name
            _MessageFrom.Email = mMessage.From.Email

        Else
            _MessageFrom.Name = ""
            _MessageFrom.Email = ""
        End If

        _MessageReceivers = New AddressCollection

        ' Only To recipients are copied, so Recieve rules see no other addresses.
        For X = 0 To mMessage.To.Count - 1
            _MessageReceivers.Add(mMessage.To(X).Name, (mMessage.To(X).Email))
        Next
        _MessageAttachnames = New ArrayList
        For X = 0 To mMessage.Attachments.Count - 1
            _MessageAttachnames.Add(mMessage.Attachments(X).FileName)
        Next
        _MessageSubject = mMessage.Subject
        _MessageBodytext = mMessage.BodyText
        _MessageSender = mMessage.Sender

        Dim passResult As Short
        passResult = CheckRules(BrisaTo.Filter.Rule.RuleType.System)
        If Not passResult = 0 Then
            mLogWriter.AddLog(Log.LogType.APP, "filtered by system")
            Return -65535
        End If
        Dim systemPassFolder As Long
        ' CheckRules resets mSaveToFolder to -255, so the system pass folder must be saved before
        ' the domain pass runs.
        systemPassFolder = mSaveToFolder
        passResult = CheckRules(BrisaTo.Filter.Rule.RuleType.Domain)
        If Not passResult = 0 Then
            mLogWriter.AddLog(Log.LogType.APP, "filtered by domain")
            Return -65535
        End If
        ' A system folder beats a domain folder. Example: system -255 and domain -3 gives -3;
        ' system -4 and domain -3 gives -4.
        If systemPassFolder = -255 Then
            SysSaveTo = mSaveToFolder

        Else
            SysSaveTo = systemPassFolder
        End If

        ' Outbound mail skips user rules, so mSaveToFolder keeps the domain pass value.
        If Not mInbound Then
            passResult = 0
        Else
            passResult = CheckRules(BrisaTo.Filter.Rule.RuleType.User)
        End If

        If Not passResult = 0 Then
            mLogWriter.AddLog(Log.LogType.APP, "filtered by user")
            Return -65535

        End If
        ' A system or domain folder overrides the user's choice. System -255, domain -3 and user 7
        ' ends as -3. Only when both earlier passes give -255 does the user's 7 stand.
        If Not SysSaveTo = -255 Then
            mSaveToFolder = SysSaveTo
        End If
        If mSaveToFolder = -255 Then
            mSaveToFolder = 0
        End If
        Return mSaveToFolder
    End Function

    Private Function CheckRules(ByVal RType As Rule.RuleType) As Short
        Dim DT As DataTable
        Dim Rule As Rule
        Dim RT As DataTable
        Dim X As Integer, Y As Integer
        Dim result As Short = 0
        ' -255 marks that no rule in this pass set a folder.
        mSaveToFolder = -255
        Select Case RType
            Case Rule.RuleType.System
                DT = BrisaTo.DB.BrisatoMail.GetSysRuleTable(mInbound)
            Case Rule.RuleType.Domain
                DT = BrisaTo.DB.BrisatoMail.GetDomainRuleTable(mUser.Domain, mInbound)
            Case Rule.RuleType.User
                DT = BrisaTo.DB.BrisatoMail.GetUserRuleTable(mUser.Id)
            Case Else
                Throw New Exception("unknow rule type")
        End Select


        ' Rows are tried in table order. Result 0 lets the next rule type run, 1 means forwarded
        ' without keeping a copy, 2 refused or bounced, 3 returned.
        For X = 0 To DT.Rows.Count - 1
            Rule = New Rule
            Rule.Refuse = DT.Rows(X)("refuse")

            Rule.SaveToFolder = DT.Rows(X)("save_to")
            ' Nullable columns go through CheckNull; the rest are assigned directly and must not
            ' be null.
            Rule.Reply = BrisaTo.Fun.CheckNull(DT.Rows(X)("reply"))
            Rule.UseNext = DT.Rows(X)("use_next")
            Rule.EnableSaveTo = DT.Rows(X)("enable_saveto")
            Rule.EnableReply = BrisaTo.Fun.CheckNull(DT.Rows(X)("enable_reply"))

            Rule.EnableForward = DT.Rows(X)("enable_forward")
            Rule.Send = DT.Rows(X)("send")
            Rule.Bounce = DT.Rows(X)("bounce")
            Rule.Forward = BrisaTo.Fun.CheckNull(DT.Rows(X)("forward"))
            Rule.SaveForward = BrisaTo.Fun.CheckNull(DT.Rows(X)("save_forward"))
            Rule.Return = DT.Rows(X)("return")
            Rule.ReturnMessage = BrisaTo.Fun.CheckNull(DT.Rows(X)("returnMessage"))
            RT = BrisaTo.DB.BrisatoMail.GetRuleInfoTable(RType, DT.Rows(X)("id"))
            For Y = 0 To RT.Rows.Count - 1
                Rule.RuleInfos.Add(New RuleInfo(RT.Rows(Y)("field_type"), RT.Rows(Y)("relation"), RT.Rows(Y)("field_value"), Not RT.Rows(Y)("must_q")))
            Next

            ' Size is passed in kilobytes: 3000 bytes gives 2.93, which becomes 3 in the Long
            ' parameter.
            If Rule.isMatch(New Address(_MessageFrom.Name, _MessageFrom.Email), _MessageReceivers, _MessageSubject, _MessageLength / 1024, _MessageAttachnames, _MessageSender, _MessageBodytext) Then

                ' The reply is queued before Return and Refuse are checked, so a returning or
                ' refusing rule still sends its reply. Return is checked first and wins over
                ' Refuse.
                If mInbound Then
                    'inbound
                    If Rule.EnableReply Then
                        mReplyTexts.Add(Rule.Reply)
                    End If
                    If Rule.Return Then
                        Me.mReturn = True
                        mReturnMessage = Rule.ReturnMessage
                        result = 3
                        Exit For
                    End If
                    If Rule.Refuse Then
                        Me.mRefuse = True
                        result = 2
                        Exit For
                    End If
                    ' Processing goes on to filing only when SaveForward keeps a copy.
                    If Rule.EnableForward Then
                        mForwards.Add(Rule.Forward)
                        If Not Rule.SaveForward Then
                            result = 1
                            Exit For
                        End If
                    End If
                    If Rule.EnableSaveTo Then
                        ' Folders 0, -3 and -4 are accepted from any pass. Any other folder is
                        ' accepted only in a user pass and only if the user owns it; otherwise the
                        ' message goes to 0.
                        If Rule.SaveToFolder = SysFolders.Inbox Or Rule.SaveToFolder = SysFolders.Deleted Or Rule.SaveToFolder = SysFolders.Trash Then
                            mSaveToFolder = Rule.SaveToFolder
                        ElseIf RType = BrisaTo.Filter.Rule.RuleType.User And BrisaTo.DB.BrisatoMail.ExistUserFolder(mUser.Id, Rule.SaveToFolder) Then
                            mSaveToFolder = Rule.SaveToFolder
                        Else
                            mSaveToFolder = 0
                        End If
                        ' Filing always ends the pass, whatever UseNext says.
                        result = 0
                        Exit For
                    End If
                Else
                    'outbound
                    If Rule.Refuse Or Rule.Bounce Then
                        ' Outbound rules ignore reply, return and filing settings. Both flags are
                        ' copied, so a rule with only Bounce leaves Refuse false.
                        Me.mRefuse = Rule.Refuse
                        Me.mBounce = Rule.Bounce
                        result = 2
                        Exit For
                    End If
                    If Rule.EnableForward Then
                        mLogWriter.AddLog(Log.LogType.APP, "forward " & Rule.Forward)
                        mForwards.Add(Rule.Forward)
                        If Not Rule.SaveForward Then
                            Rule.Send = False
                            mSend = False
                            result = 1
                            Exit For
                        Else
                            Rule.Send = True
                            mSend = True
                        End If
                    End If
                    ' The last matched rule's Send wins, and a forward that keeps a copy forces it
                    ' true.
                    mSend = Rule.Send
                End If
                ' Without UseNext, the first matching rule ends the pass even if it only replied
                ' or forwarded.
                If Not Rule.UseNext Then
                    Exit For
                End If
            End If
        Next

        Return result
    End Function

End Class
End Namespace
