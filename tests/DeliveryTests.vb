''' <summary>Mail sent with the library's SMTP client through the SMTP stand-in, stored by the library.</summary>
Public Class DeliveryTests
    <Fact>
    Public Sub MessageToALocalMailboxLandsInTheInbox()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Dim smtp As BrisaTo.SMTP.SMTP = Mail.Send(sender, "secret1", rcpt, "Hello there")
        Assert.Equal(1, smtp.RcptOK)
        Assert.Equal({"0:Hello there"}, Mail.Mails(rcpt))
        Dim id As Object = Db.Run("select m.id from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0", rcpt)
        Dim file As String = IO.Path.Combine(Mail.BinPath, "mailbox", rcpt.Substring(4), "ann", "0", id & ".eml")
        Assert.True(IO.File.Exists(file))
        Assert.Equal(New IO.FileInfo(file).Length, CLng(Db.Run("select used from tblUser where email=@p0", rcpt)))
        Assert.Equal("Hello there", New BrisaTo.Mime.MimeParser(file).Subject)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Assert.Equal(0, Mail.Send(sender, "wrong", rcpt, "x").RcptOK)
        Assert.Empty(Mail.Mails(rcpt))
    End Sub

    <Fact>
    Public Sub OverQuotaIsRefusedWithTheLibrarysCode()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Db.Run("update tblUser set size=100 where email=@p0", rcpt)
        Dim smtp As BrisaTo.SMTP.SMTP = Mail.Send(sender, "secret1", rcpt, "Too big")
        Assert.Equal(0, smtp.RcptOK)
        Assert.Contains("552 " & rcpt & ": 4", smtp.Rcpts(0).Message)
        Assert.Empty(Mail.Mails(rcpt))
    End Sub

    <Fact>
    Public Sub RecipientOutsideTheLocalDomainsIsQueued()
        Dim sender As String = Db.NewMailbox("secret1")
        Assert.Equal(1, Mail.Send(sender, "secret1", "bob@example.org", "Away").RcptOK)
        Dim id As Object = Db.Run("select e_id from tblExRcpt where rcpt='bob@example.org' and [domain]='example.org'")
        Assert.Equal(True, Db.Run("select save_ok from tblExMail where id=@p0", id))
        Assert.Equal("Away", New BrisaTo.Mime.MimeParser(IO.Path.Combine(Mail.BinPath, "queue", id & ".eml")).Subject)
    End Sub
End Class
