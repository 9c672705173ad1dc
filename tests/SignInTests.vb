''' <summary>Signing in and out as each role, through the running site's login form.</summary>
Public Class SignInTests
    ''' <summary>Posts the login form with the code read from the verify-code image, or another code.</summary>
    Public Shared Function SignIn(ByVal b As Browser, ByVal User As String, ByVal Password As String, ByVal UserType As Integer, Optional ByVal RightCode As Boolean = True) As String
        b.Get("/login.aspx")
        Dim code As String = b.ReadVerifyCode("/VerifyCode.aspx")
        ' Adding one modulo 10000 always gives a different four-digit code, for example 9999
        ' becomes 0000.
        If Not RightCode Then code = ((CInt(code) + 1) Mod 10000).ToString("0000")
        ' The HTML returned is the page reached after the post.
        Return b.Submit("txtUser=" & User, "txtPass=" & Password, "cboUserType=" & UserType, "txtVerifyCode=" & code)
    End Function

    Public Shared Function Message(ByVal Html As String) As String
        ' Singleline lets the message span several lines. If no lblMessage span is found, the
        ' result is an empty string.
        Return Web.HttpUtility.HtmlDecode(Regex.Match(Html, "<span id=""lblMessage"">(.*?)</span>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    <Fact>
    Public Sub SystemAdministratorSignsInAndDefaultLeadsToHisIndex()
        Dim b As New Browser
        ' User type 2 signs in as system administrator, 1 as domain administrator and 3 as mailbox
        ' user.
        SignIn(b, "admin", "admin", 2)
        Assert.EndsWith("/admin/index.aspx", b.Url)
        b.Get("/default.aspx")
        Assert.EndsWith("/admin/index.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub DomainAdministratorSignsInAndDefaultLeadsToHisIndex()
        Dim domain As String = Db.NewDomain("secret1")
        Dim b As New Browser
        SignIn(b, domain, "secret1", 1)
        Assert.EndsWith("/domain/index.aspx", b.Url)
        b.Get("/default.aspx")
        Assert.EndsWith("/domain/index.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub MailboxUserSignsInAndDefaultLeadsToHisIndex()
        Dim email As String = Db.NewMailbox("secret1")
        Dim b As New Browser
        ' The address is upper-cased to check that sign-in matches it regardless of case.
        SignIn(b, email.ToUpper(), "secret1", 3)
        Assert.EndsWith("/mailbox/index.aspx", b.Url)
        b.Get("/default.aspx")
        Assert.EndsWith("/mailbox/index.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub MailboxUserSignsInThroughADomainAlias()
        Dim email As String = Db.NewMailbox("secret1")
        Dim aliasName As String = "alias-" & email.Substring(email.IndexOf("@") + 1)
        ' The alias is mapped to the mailbox's real domain, so "ann@" plus the alias must reach
        ' the same mailbox.
        Db.Run("insert into tblDomainCName ([domain], CName) values (@p0, @p1)", email.Substring(email.IndexOf("@") + 1), aliasName)
        Dim b As New Browser
        SignIn(b, "ann@" & aliasName, "secret1", 3)
        Assert.EndsWith("/mailbox/index.aspx", b.Url)
    End Sub

    <Theory>
    <InlineData("admin", "wrong", 2, True, "pass_error")>
    <InlineData("nobody", "admin", 2, True, "user_or_pass_error")>
    <InlineData("nobody@nowhere.test", "admin", 3, True, "user_or_pass_error")>
    <InlineData("", "admin", 2, True, "username_req")>
    <InlineData("admin", "", 2, True, "password_req")>
    <InlineData("admin", "admin", 2, False, "verifycode_error")>
    Public Sub RefusedSignInSaysWhy(ByVal User As String, ByVal Password As String, ByVal UserType As Integer, ByVal RightCode As Boolean, ByVal Key As String)
        Dim b As New Browser
        ' Each row must land on the error page, showing the English text for its key.
        Dim html As String = SignIn(b, User, Password, UserType, RightCode)
        Assert.Contains("/error.aspx", b.Url)
        Assert.Equal(Browser.Text("English", Key), Message(html))
    End Sub

    <Fact>
    Public Sub ASolvedCodeServesOnePost()
        Dim b As New Browser
        b.Get("/login.aspx")
        Dim code As String = b.ReadVerifyCode("/VerifyCode.aspx")
        ' The first post uses up the solved code even though its password is wrong.
        b.Submit("txtUser=admin", "txtPass=wrong", "cboUserType=2", "txtVerifyCode=" & code)
        b.Get("/login.aspx")
        ' Reposting the same code with the right password is refused with the session-out message.
        Dim html As String = b.Submit("txtUser=admin", "txtPass=admin", "cboUserType=2", "txtVerifyCode=" & code)
        Assert.Equal(Browser.Text("English", "vc_session_out"), Message(html))
    End Sub

    <Fact>
    Public Sub SavedUserNameOutlivesTheBrowserUntilNotSaved()
        Dim b As New Browser
        Dim site As New Uri(Browser.Site)
        b.Get("/login.aspx")
        ' With chkSave, both cookies get a future expiry, so they outlive the browser session.
        b.Submit("txtUser=admin", "txtPass=admin", "cboUserType=2", "chkSave=on", "txtVerifyCode=" & b.ReadVerifyCode("/VerifyCode.aspx"))
        Assert.True(b.Cookies.GetCookies(site)("brisato_user").Expires > Now)
        Assert.True(b.Cookies.GetCookies(site)("user_type").Expires > Now)
        b.Get("/login.aspx")
        b.Submit("txtUser=admin", "txtPass=admin", "cboUserType=2", "txtVerifyCode=" & b.ReadVerifyCode("/VerifyCode.aspx"))
        ' A later sign-in without chkSave drops the saved user name cookie.
        Assert.Null(b.Cookies.GetCookies(site)("brisato_user"))
    End Sub

    <Fact>
    Public Sub SignOutEndsTheSession()
        Dim b As New Browser
        SignIn(b, "admin", "admin", 2)
        ' After signing out, default.aspx must send the browser back to the login page.
        b.Get("/login.aspx?act=logout")
        b.Get("/default.aspx")
        Assert.EndsWith("/login.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub WithVerifyCodeOffSignInNeedsNoCode()
        ' The site folder comes from the SITE_WEB environment variable.
        Dim config As String = IO.Path.Combine(Environment.GetEnvironmentVariable("SITE_WEB"), "web.config")
        Dim original As String = IO.File.ReadAllText(config)
        Try
            ' The Finally block puts the original file back and waits for the code field again,
            ' even if an assertion fails.
            WriteConfig(config, original.Replace("key=""enable_verifycode"" value=""1""", "key=""enable_verifycode"" value=""0"""))
            WaitForLoginPage(False)
            Dim b As New Browser
            ' A deliberately wrong code is sent, so success shows that the code is not checked.
            SignIn(b, "admin", "admin", 2, False)
            Assert.EndsWith("/admin/index.aspx", b.Url)
        Finally
            WriteConfig(config, original)
            WaitForLoginPage(True)
        End Try
    End Sub

    ''' <summary>Replaces web.config in one step, so that the site never reads half a file.</summary>
    Private Shared Sub WriteConfig(ByVal Path As String, ByVal Text As String)
        IO.File.WriteAllText(Path & ".new", Text)
        ' The new text is written beside the config first, then swapped in by File.Replace with no
        ' backup file.
        IO.File.Replace(Path & ".new", Path, Nothing)
    End Sub

    ''' <summary>Waits until the restarted site shows the login page with or without the code field.</summary>
    Private Shared Sub WaitForLoginPage(ByVal WithCode As Boolean)
        ' The loop tries up to 180 times, one second apart, ignoring errors while the site
        ' restarts. If the page never matches, it simply returns after the last try.
        For i As Integer = 1 To 180
            Try
                If New Browser().Get("/login.aspx").Contains("txtVerifyCode") = WithCode Then Return
            Catch ex As Exception
            End Try
            Threading.Thread.Sleep(1000)
        Next
    End Sub

    <Fact>
    Public Sub DesServiceEncryptsAsTheLoginCompares()
        Dim c As New WebClient
        c.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
        ' The service is posted the form field Pass=admin. Its XML reply must hold the stored
        ' admin_password value between tags.
        Dim xml As String = c.UploadString(Browser.Site & "/DES.asmx/Encrypt", "Pass=admin")
        Assert.Contains(">" & Db.Run("select FieldValue from tblConfig where FieldName='admin_password'") & "<", xml)
    End Sub
End Class
