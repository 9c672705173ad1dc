''' <summary>The domain administrator's pages, through the running site.</summary>
Public Class DomainTests
    ''' <summary>A new domain with the given users (password secret1), its administrator signed in.</summary>
    Private Shared Function SignedIn(ByRef Domain As String, ByVal ParamArray Users() As String) As Browser
        Domain = Db.NewDomain("secret1")
        For Each u As String In Users
            Db.Run("insert into tblUser ([user], [domain], pass, [path], user_name) values (@p0, @p1, @p2, '', @p0)", u, Domain, BrisaTo.DES.Encrypt("secret1", "CHANGEME", ""))
        Next
        Dim b As New Browser
        SignInTests.SignIn(b, Domain, "secret1", 1)
        Return b
    End Function

    Private Shared Function Rows(ByVal Html As String) As String()
        Return Regex.Matches(Html, "<a href=""User_edit.aspx\?user=([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub UserGridPagesGoesToAPageAndExportsEveryRow()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, Enumerable.Range(10, 30).Select(Function(i) "u" & i).ToArray())
        Assert.Equal(25, Rows(b.Get("/domain/User_List.aspx")).Length)
        Assert.Contains("Records 1 to 25 of 30, page 1 of 2", b.Html)
        Assert.Equal({"u35", "u36", "u37", "u38", "u39"}, Rows(b.Submit("__EVENTTARGET=DataGrid1$LBtnNext")))
        Assert.Equal("u10", Rows(b.Submit("DataGrid1$txtGo=1", "DataGrid1$btnGO=GO"))(0))
        Assert.Equal("u35", Rows(b.Submit("DataGrid1$txtGo=9", "DataGrid1$btnGO=GO"))(0))
        Dim csv As String = b.Submit("DataGrid1$Button1=Excel")
        Assert.Equal("application/vnd.ms-excel", b.ContentType)
        Dim lines() As String = csv.Trim().Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(31, lines.Length)
        Assert.StartsWith("u10,u10,", lines(1))
    End Sub

    ''' <summary>Waits up to 20 seconds for at least Count mails stored for a user.</summary>
    Private Shared Function MailsSoon(ByVal Email As String, ByVal Count As Integer) As List(Of String)
        For i As Integer = 1 To 40
            If Mail.Mails(Email).Count >= Count Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Return Mail.Mails(Email)
    End Function

    <Fact>
    Public Sub BroadcastReachesEveryInboxAndAnotherCanFollow()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann", "bob")
        b.Get("/domain/message.aspx")
        b.Submit("txtSubject=Office closed", "txtBody=On Friday", "Button1=Send")
        Assert.Contains("/Hint.aspx", b.Url)
        Assert.Equal({"0:Office closed"}, MailsSoon("ann@" & domain, 1))
        Assert.Equal({"0:Office closed"}, MailsSoon("bob@" & domain, 1))
        Assert.IsType(Of DateTime)(Db.Run("select finish_date from tblBroadcastMsg where [domain]=@p0", domain))
        b.Get("/domain/message.aspx")
        b.Submit("txtSubject=Open again", "txtBody=On Monday", "Button1=Send")
        Assert.Contains("/Hint.aspx", b.Url)
        Assert.Equal(2, MailsSoon("ann@" & domain, 2).Count)
    End Sub
End Class
