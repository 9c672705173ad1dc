''' <summary>Mail sent with the library's SMTP client through the SMTP stand-in, stored by the library.</summary>
Public Class DeliveryTests
    <Fact>
    Public Sub MessageToALocalMailboxLandsInTheInbox()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        ' A line holding only "." sits mid-body. The text after it must still arrive (checked
        ' below).
        Dim smtp As BrisaTo.SMTP.SMTP = Mail.Send(sender, "secret1", rcpt, "Hello there", "Hello" & vbCrLf & "." & vbCrLf & "after the dot")
        ' RcptOK counts the recipients the server accepted.
        Assert.Equal(1, smtp.RcptOK)
        Assert.Equal({"0:Hello there"}, Mail.Mails(rcpt))
        Dim id As Object = Db.Run("select m.id from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0", rcpt)
        ' Substring(4) strips "ann@". The message sits in ann's inbox folder 0, named by its row
        ' id.
        Dim file As String = IO.Path.Combine(Mail.BinPath, "mailbox", rcpt.Substring(4), "ann", "0", id & ".eml")
        Assert.True(IO.File.Exists(file))
        ' The mailbox's used column must equal the stored file's size.
        Assert.Equal(New IO.FileInfo(file).Length, CLng(Db.Run("select used from tblUser where email=@p0", rcpt)))
        Assert.Equal("Hello there", New BrisaTo.Mime.MimeParser(file).Subject)
        Assert.Contains("after the dot", New BrisaTo.Mime.MimeParser(file).BodyText)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        ' A wrong password leaves no recipient accepted and nothing stored.
        Assert.Equal(0, Mail.Send(sender, "wrong", rcpt, "x").RcptOK)
        Assert.Empty(Mail.Mails(rcpt))
    End Sub

    <Fact>
    Public Sub OverQuotaIsRefusedWithTheLibrarysCode()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        ' The recipient's size limit is lowered to 100 so the message does not fit.
        Db.Run("update tblUser set size=100 where email=@p0", rcpt)
        Dim smtp As BrisaTo.SMTP.SMTP = Mail.Send(sender, "secret1", rcpt, "Too big")
        Assert.Equal(0, smtp.RcptOK)
        ' The refusal text starts with 552 and the address, followed by the library's code.
        Assert.Contains("552 " & rcpt & ": 4", smtp.Rcpts(0).Message)
        Assert.Empty(Mail.Mails(rcpt))
    End Sub

    <Fact>
    Public Sub RecipientOutsideTheLocalDomainsIsQueued()
        Dim sender As String = Db.NewMailbox("secret1")
        ' An address outside the local domains is still accepted, but is stored in the queue
        ' instead of a mailbox.
        Assert.Equal(1, Mail.Send(sender, "secret1", "bob@example.org", "Away").RcptOK)
        ' The queue row is found by recipient and domain. Its e_id also names the file under
        ' BinPath/queue.
        Dim id As Object = Db.Run("select e_id from tblExRcpt where rcpt='bob@example.org' and [domain]='example.org'")
        Assert.Equal(True, Db.Run("select save_ok from tblExMail where id=@p0", id))
        Assert.Equal("Away", New BrisaTo.Mime.MimeParser(IO.Path.Combine(Mail.BinPath, "queue", id & ".eml")).Subject)
    End Sub

    Private Shared Function UserId(ByVal Email As String) As Object
        Return Db.Run("select id from tblUser where email=@p0", Email)
    End Function

    ''' <summary>Adds a condition (field, relation, value; case ignored) to a rule of the given info table.</summary>
    Private Shared Sub AddCondition(ByVal Table As String, ByVal RuleId As Object, ByVal Field As Integer, ByVal Relation As Integer, ByVal Value As String)
        ' The table name is concatenated because SQL parameters cannot name a table. Field and
        ' relation are stored as given, and must_q is always 0.
        Db.Run("insert into " & Table & " (rule_id, field_type, relation, field_value, must_q) values (@p0, @p1, @p2, @p3, 0)", RuleId, Field, Relation, Value)
    End Sub

    <Fact>
    Public Sub UserRuleSavesMatchingMailToHisFolder()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        ' Run returns the first selected value, so "select @@identity" hands back the new folder's
        ' id.
        Dim folder As Object = Db.Run("insert into tblUserFolder (u_id, folder_name) values (@p0, 'Reports'); select @@identity", UserId(rcpt))
        Dim rule As Object = Db.Run("insert into tblRule (name, u_id, enable_saveto, save_to, order_no) values ('r', @p0, 1, @p1, 1); select @@identity", UserId(rcpt), folder)
        AddCondition("tblRuleInfo", rule, 2, 0, "report")
        Mail.Send(sender, "secret1", rcpt, "Monthly REPORT")
        Mail.Send(sender, "secret1", rcpt, "Lunch")
        ' The list is sorted so the check does not depend on the order Mails returns.
        Assert.Equal({"0:Lunch", folder & ":Monthly REPORT"}, Mail.Mails(rcpt).OrderBy(Function(m) m).ToArray())
        ' The library's size for the folder must equal the size stored for the message filed
        ' there.
        Assert.Equal(CLng(Db.Run("select size from tblMail3 where folder_id=@p0", folder)), BrisaTo.DB.BrisatoMail.GetMailSize(CLng(UserId(rcpt)), CLng(folder)))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub UserRuleForwardsKeepingACopyOrNot(ByVal KeepCopy As Boolean)
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2"), target As String = Db.NewMailbox("secret3")
        ' KeepCopy goes into save_forward.
        Dim rule As Object = Db.Run("insert into tblRule (name, u_id, enable_forward, forward, save_forward, order_no) values ('r', @p0, 1, @p1, @p2, 1); select @@identity", UserId(rcpt), target, KeepCopy)
        AddCondition("tblRuleInfo", rule, 0, 0, "@")
        Mail.Send(sender, "secret1", rcpt, "Pass it on")
        Assert.Equal({"0:Pass it on"}, Mail.Mails(target))
        ' The recipient keeps a copy only when KeepCopy is true.
        Assert.Equal(If(KeepCopy, 1, 0), Mail.Mails(rcpt).Count)
    End Sub

    <Fact>
    Public Sub DomainRuleRefusesTheMessage()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        ' The rule belongs to the recipient's domain and applies to inbound mail.
        Dim rule As Object = Db.Run("insert into tblDomainRule (name, [domain], inbound, refuse, order_no) values ('r', @p0, 1, 1, 1); select @@identity", rcpt.Substring(4))
        AddCondition("tblDomainRuleInfo", rule, 0, 2, sender)
        Mail.Send(sender, "secret1", rcpt, "Unwanted")
        Assert.Empty(Mail.Mails(rcpt))
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "From: " & sender & vbCrLf & "To: " & rcpt & vbCrLf & "Subject: Unwanted" & vbCrLf & vbCrLf & "hello" & vbCrLf)
        ' The library's filter runs directly on a hand-written copy of the message, so its verdict
        ' and Refuse flag can be read.
        Dim rules As New BrisaTo.Filter.Filter(New BrisaTo.BrisatoUser(rcpt), New BrisaTo.Mime.MimeParser(file), New BrisaTo.LogWriter(BrisaTo.LogWriter.LogClass.SMTP, IO.Path.GetTempPath()), True)
        Assert.Equal(-65535, rules.CheckRule())
        Assert.True(rules.Refuse)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SystemRuleReturnsTheMessageToItsSender()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        ' A system rule is not tied to one domain. The Finally removes it even if sending throws,
        ' so later tests, which run one at a time, never meet it.
        Dim rule As Object = Db.Run("insert into tblSysRule (name, inbound, [return], returnMessage, order_no) values ('r', 1, 1, 'No mail for %USER%', 1); select @@identity")
        Try
            ' The condition value includes this recipient's address, so only this test's message
            ' matches.
            AddCondition("tblSysRuleInfo", rule, 2, 2, "Send it back " & rcpt)
            Mail.Send(sender, "secret1", rcpt, "Send it back " & rcpt)
        Finally
            Db.Run("delete from tblSysRule where id=@p0", rule)
        End Try
        Assert.Empty(Mail.Mails(rcpt))
        ' The returned message lands in the sender's own mailbox.
        Assert.Equal(1, Mail.Mails(sender).Count)
    End Sub

    <Fact>
    Public Sub AutoReplyAnswersTheSender()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Db.Run("update tblUser set auto_reply=1, reply_text='Away until Monday' where email=@p0", rcpt)
        Mail.Send(sender, "secret1", rcpt, "Are you there")
        ' The reply's subject is the recipient's address, then "'s auto reply: ", then the
        ' original subject.
        Assert.Equal({"0:" & rcpt & "'s auto reply: Are you there"}, Mail.Mails(sender))
        Assert.Equal(1, Mail.Mails(rcpt).Count)
        ' Even with the sender forwarding elsewhere and keeping no copy, the second auto reply is
        ' expected in the sender's mailbox, making two.
        Db.Run("update tblUser set enable_forward=1, forward='away@example.org', save_forward=0 where email=@p0", sender)
        Mail.Send(sender, "secret1", rcpt, "Still there")
        Assert.Equal(2, Mail.Mails(sender).Count)
    End Sub
End Class
