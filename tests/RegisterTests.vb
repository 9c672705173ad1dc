''' <summary>Registering a free mailbox through register.aspx.</summary>
Public Class RegisterTests
    ''' <summary>
    ''' Code is set through ByRef, so a test can reuse the code it just solved.
    ''' </summary>
    Private Shared Function Register(ByVal b As Browser, ByVal Domain As String, ByVal User As String, ByVal Password As String, ByVal Password2 As String, Optional ByVal RightCode As Boolean = True, Optional ByRef Code As String = Nothing) As String
        b.Get("/mailbox/register.aspx")
        Code = b.ReadVerifyCode("/VerifyCode.aspx?t=reg")
        ' Turns the code into a different four-digit code. For example, "0042" becomes "0043", and
        ' "9999" becomes 10000 Mod 10000 = 0, which is "0000".
        If Not RightCode Then Code = ((CInt(Code) + 1) Mod 10000).ToString("0000")
        Return b.Submit("user=" & User, "Domain=" & Domain, "pass=" & Password, "pass2=" & Password2, "VerifyCode=" & Code)
    End Function

    <Fact>
    Public Sub NewMailboxIsCreatedWithItsFoldersAndCanSignIn()
        Dim domain As String = Db.NewDomain("x", True)
        Dim b As New Browser
        Assert.Contains("<option value=""" & domain & """>", b.Get("/mailbox/register.aspx"))
        Dim code As String = Nothing
        Dim html As String = Register(b, domain, "bob", "secret1", "secret1", Code:=code)
        Assert.Equal(Browser.Text("English", "NEW_USER_OK"), SignInTests.Message(html))
        ' The solved code does not register a second mailbox.
        b.Get("/mailbox/register.aspx")
        ' Posting the already used code for a second user gives vc_session_out.
        Assert.Equal(Browser.Text("English", "vc_session_out"), SignInTests.Message(b.Submit("user=carl", "Domain=" & domain, "pass=secret1", "pass2=secret1", "VerifyCode=" & code)))
        ' Only bob was created in the domain.
        Assert.Equal(1, CInt(Db.Run("select count(*) from tblUser where [domain]=@p0", domain)))
        ' Registration creates folders 0, -1, -2 and -3 under mailbox\<domain>\bob in the data
        ' folder.
        For Each folder As String In {"0", "-1", "-2", "-3"}
            Assert.True(IO.Directory.Exists(IO.Path.Combine(Mail.BinPath, "mailbox", domain, "bob", folder)), folder)
        Next
        SignInTests.SignIn(New Browser(), "bob@" & domain, "secret1", 3)
    End Sub

    ''' <summary>
    ''' Each case changes one input from a valid registration and expects the message key it
    ''' triggers.
    ''' </summary>
    <Theory>
    <InlineData("ann", "secret1", "secret1", True, True, "USERNAME_EXISTED")>
    <InlineData("bob", "short", "short", True, True, "PASSWORD_LENGTH")>
    <InlineData("bob", "secret1", "secret2", True, True, "PASS_DIFFERENT")>
    <InlineData("bob", "secret1", "secret1", False, True, "DOMAIN_REG_DISABLED")>
    <InlineData("bob", "secret1", "secret1", True, False, "verifycode_error")>
    Public Sub RefusedRegistrationSaysWhy(ByVal User As String, ByVal Password As String, ByVal Password2 As String, ByVal RegEnable As Boolean, ByVal RightCode As Boolean, ByVal Key As String)
        Dim domain As String = Db.NewDomain("x", RegEnable)
        ' A user named ann already exists in the domain, which makes the first case fail with
        ' USERNAME_EXISTED.
        Db.Run("insert into tblUser ([user], [domain], pass) values ('ann', @p0, 'x')", domain)
        Dim b As New Browser
        Dim html As String = Register(b, domain, User, Password, Password2, RightCode)
        Assert.Contains("/error.aspx", b.Url)
        Assert.Equal(Browser.Text("English", Key), SignInTests.Message(html))
    End Sub
End Class
