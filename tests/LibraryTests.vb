Imports BrisaTo.DB

''' <summary>The library's configuration, log and server-side queries, called directly.</summary>
Public Class LibraryTests
    ''' <summary>
    ''' Mail.BinPath is read once so Mail is set up before these tests call the library directly;
    ''' the value is not used.
    ''' </summary>
    Shared Sub New()
        Dim touch As String = Mail.BinPath
    End Sub

    <Fact>
    Public Sub ConfigReadsTheIniFileAndIniFileWritesItBack()
        Dim file As String = IO.Path.GetTempFileName()
        ' The sections are written in upper and lower case, and MAX_CONN_PER_IP is left out to
        ' check its default of 50.
        IO.File.WriteAllText(file, "[SMTP]" & vbCrLf & "port=2525" & vbCrLf & "helo_domain=mail.test" & vbCrLf & "[pop3]" & vbCrLf & "port=1110" & vbCrLf)
        Dim smtp As New BrisaTo.Config.SMTP(file)
        Assert.Equal(2525, smtp.Port)
        Assert.Equal(50, smtp.MAX_CONN_PER_IP)
        Assert.Equal(1110, New BrisaTo.Config.POP3(file).Port)
        smtp.HostName = "mx.test"
        smtp.Save()
        Assert.Equal("mx.test", New BrisaTo.Config.SMTP(file).HostName)
        ' While another stream holds the file with FileShare.None, INIFile cannot open it and
        ' throws an IOException.
        Using other As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            Assert.ThrowsAny(Of IO.IOException)(Function() New BrisaTo.Profile.INIFile(file))
        End Using
        Dim ini As New BrisaTo.Profile.INIFile(file)
        ' A Nothing section finds no key and gives Nothing.
        Assert.Null(ini.GetValue(Nothing, "port"))
        ' The lowercase "smtp" section is read back by Config.SMTP as its port, so section names
        ' match regardless of case.
        ini.SetValue("smtp", "port", "26")
        ' Charset is read by Config.SMTP from the common section.
        ini.SetValue("common", "charset", "gb2312")
        ini.SaveFile()
        Assert.Equal(26, New BrisaTo.Config.SMTP(file).Port)
        Assert.Equal("gb2312", New BrisaTo.Config.SMTP(file).Charset)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub Md5HashesEveryCharacterOfTheText()
        ' The input is non-ASCII, so the digest depends on how each character is turned into bytes
        ' before hashing.
        Assert.Equal("a7bac2239fcdcb3a067903d8077c4a07", BrisaTo.Fun.Global.MD5("中文"))
    End Sub

    <Fact>
    Public Sub CommandHelpersReturnTheirResultAndStoreBinaryFields()
        ' A new table name per run keeps these writes apart from other data.
        Dim table As String = "tblbin" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Db.Run("create table [" & table & "] (id int identity(1,1) not null primary key, data image null)")
        ' InsertRowRt takes separate column and value lists and returns 1 for this first row.
        Assert.Equal(1, BrisaTo.Conn.SQLConn.InsertRowRt(table, New ArrayList From {"data"}, New ArrayList From {New Byte() {1}}))
        Dim id As Long
        ' InsertRowRtID takes names and values alternating in one list and sets id to the new
        ' identity, 2.
        Assert.True(BrisaTo.Conn.SQLConn.InsertRowRtID(table, New ArrayList From {"data", New Byte() {2}}, id))
        Assert.Equal(2L, id)
        Assert.True(BrisaTo.Conn.SQLConn.UpdateBinary(table, "data", New Byte() {7, 8, 9}, "id=1"))
        Assert.Equal(New Byte() {7, 8, 9}, Db.Run("select data from [" & table & "] where id=1"))
        ' The update touches both rows, and GetIdByExcuteCmd returns 2.
        Assert.Equal(2, BrisaTo.Conn.SQLConn.GetIdByExcuteCmd(New SqlClient.SqlCommand("update [" & table & "] set data=null")))
        ' Both query helpers run the whole batch, so the insert happens before the count is read:
        ' 3 rows, then 4.
        Assert.Equal(3, BrisaTo.Conn.SQLConn.GetIntBySQL("insert into [" & table & "] (data) values (null); select count(*) from [" & table & "]"))
        Assert.Equal("4", BrisaTo.Conn.SQLConn.GetStrBySQL("insert into [" & table & "] (data) values (null); select cast(count(*) as varchar(9)) from [" & table & "]"))
    End Sub

    <Fact>
    Public Sub DeliveryIsLoggedWhereTheLogPageLooks()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Mail.Send(sender, "secret1", rcpt, "Logged")
        ' The SMTP log for today is named SMTP plus the date as yyMMdd, under the log directory
        ' beside the mail data.
        Dim log As String = IO.Path.Combine(Mail.BinPath, "log", "SMTP" & Today.ToString("yyMMdd") & ".log")
        ' Polls up to 50 times at 100 ms, about five seconds, for the recipient to appear; the
        ' assertion then reads the file either way.
        For i As Integer = 1 To 50
            If IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).Contains(rcpt) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Contains(" APP SaveMail: " & sender & "->" & rcpt, IO.File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub HostLimitsAndIpListsAreLookedUp()
        Dim domain As String = Db.NewDomain("x")
        Db.Run("insert into tblSendLimit (domainName, HostName) values (@p0, 'relay.test')", domain)
        ' A host in the domain's send list is not found by the receive lookup, and likewise for
        ' the user lists.
        Assert.True(BrisatoMail.SendLimitExist(domain, "relay.test"))
        Assert.False(BrisatoMail.ReceiveLimitExist(domain, "relay.test"))
        Dim user As String = Db.NewMailbox("x")
        Dim id As Long = CLng(Db.Run("select id from tblUser where email=@p0", user))
        Db.Run("insert into tblUserReceiveLimit (u_id, HostName) values (@p0, 'relay.test')", id)
        Assert.True(BrisatoMail.UserReceiveLimitExist(id, "relay.test"))
        Assert.False(BrisatoMail.UserSendLimitExist(id, "relay.test"))
        ' IP ranges are stored as IPValue numbers, so an address matches when its value lies
        ' between begin_ip and end_ip.
        Db.Run("insert into tblBadSMTPIP (begin_ip, end_ip) values (@p0, @p1)", BrisaTo.Fun.Global.IPValue("10.1.0.0"), BrisaTo.Fun.Global.IPValue("10.1.255.255"))
        Db.Run("insert into tblTrustSMTPIP (begin_ip, end_ip) values (@p0, @p1)", BrisaTo.Fun.Global.IPValue("10.2.0.0"), BrisaTo.Fun.Global.IPValue("10.2.0.255"))
        Assert.True(BrisatoMail.InBlackList("10.1.2.3"))
        Assert.False(BrisatoMail.InBlackList("10.2.0.7"))
        Assert.True(BrisatoMail.IsTrustSMTPIP("10.2.0.7"))
        Assert.False(BrisatoMail.IsTrustSMTPIP("10.1.2.3"))
    End Sub

    <Fact>
    Public Sub MxRecordsAreCached()
        ' The records go in with preference 20 before 10, yet GetMX returns them lowest preference
        ' first.
        BrisatoMail.NewMx("mx.test", "b.mx.test", 20)
        BrisatoMail.NewMx("mx.test", "a.mx.test", 10)
        Dim t As DataTable = BrisatoMail.GetMX("mx.test")
        Assert.Equal({"a.mx.test", "b.mx.test"}, t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("mx"))).ToArray())
    End Sub

    <Fact>
    Public Sub QueuedRecipientIsPendingUntilExchangedAndAgainWhenReleased()
        Dim sender As String = Db.NewMailbox("secret1")
        ' A random external domain makes the message wait in the outgoing queue rather than be
        ' delivered locally.
        Dim rcpt As String = "carol@" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".example.org"
        Mail.Send(sender, "secret1", rcpt, "Queued")
        Dim pending = Function() BrisatoMail.PendingExMails().Rows.Cast(Of DataRow)().Where(Function(r) CStr(r("rcpt")) = rcpt).ToList()
        Dim row As DataRow = pending().Single()
        ' Marking the queue row as being exchanged takes it out of the pending list.
        BrisatoMail.ExchangingRcpt(CLng(row("id")))
        Assert.Empty(pending())
        ' Releasing by e_id and the recipient's domain makes the same recipient pending again.
        BrisatoMail.ReleaseExMail(CLng(row("e_id")), rcpt.Substring(rcpt.IndexOf("@") + 1))
        Assert.Single(pending())
    End Sub

    <Fact>
    Public Sub MessageCountsAndBroadcastsAreRead()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Mail.Send(sender, "secret1", rcpt, "One")
        Mail.Send(sender, "secret1", rcpt, "Two")
        Assert.Equal(2, BrisatoMail.UserMessages(CLng(Db.Run("select id from tblUser where email=@p0", rcpt))))
        ' @@identity returns the id of the broadcast row just inserted.
        Dim id As Long = CLng(Db.Run("insert into tblBroadcastMsg (m_id, [domain]) values ('m1', @p0); select @@identity", rcpt.Substring(4)))
        Assert.Contains(id, BrisatoMail.GetBroadcastMSG().Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("id"))))
        ' A finished broadcast is no longer returned by GetBroadcastMSG.
        BrisatoMail.FinishBroadcastMSG(id)
        Assert.DoesNotContain(id, BrisatoMail.GetBroadcastMSG().Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("id"))))
    End Sub
End Class
