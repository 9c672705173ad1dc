''' <summary>The login page, its languages and the language switches, through the running site.</summary>
Public Class LoginPageTests
    Private Shared Function Caption(ByVal Html As String) As String
        ' Returns the lblLogin text, or an empty string when the span is missing.
        Return Regex.Match(Html, "<span id=""lblLogin"">([^<]*)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub LoginPageShowsCaptionsAndUserTypesInEnglishByDefault()
        Dim b As New Browser
        Dim html As String = b.Get("/login.aspx")
        Assert.Equal(Browser.Text("English", "Login_caption"), Caption(html))
        ' The option values are the login types; SignIn uses 3 for mailbox users.
        Assert.Contains("<option value=""3"">" & Browser.Text("English", "mailbox_user") & "</option>", html)
        Assert.Contains("<option value=""1"">" & Browser.Text("English", "domain_admin") & "</option>", html)
        Assert.Contains("<option value=""2"">" & Browser.Text("English", "system_admin") & "</option>", html)
        Assert.Contains("name=""txtVerifyCode""", html)
    End Sub

    <Fact>
    Public Sub LoginPageSpelledWithCapitalOpensTheSamePage()
        Assert.Equal(Browser.Text("English", "Login_caption"), Caption(New Browser().Get("/Login.aspx")))
    End Sub

    <Theory>
    <InlineData("zh-CN,zh;q=0.9,en;q=0.8", "Chinese")>
    <InlineData("zh-TW,zh;q=0.9", "ChineseBig5")>
    <InlineData("de-DE,de;q=0.9", "English")>
    Public Sub BrowserLanguagePicksTheLanguage(ByVal Header As String, ByVal Language As String)
        ' zh-CN picks Chinese, zh-TW ChineseBig5, and a language with no texts falls back to
        ' English; each page is sent as UTF-8.
        Dim b As New Browser With {.AcceptLanguage = Header}
        Assert.Equal(Browser.Text(Language, "Login_caption"), Caption(b.Get("/login.aspx")))
        Assert.Equal("text/html; charset=utf-8", b.ContentType)
    End Sub

    <Fact>
    Public Sub LangCookieWinsOverTheBrowserLanguage()
        Dim b As New Browser With {.AcceptLanguage = "en-US"}
        ' The cookie is set for the site's host, so it is sent with the request and lang 1 wins
        ' over en-US.
        b.Cookies.Add(New Cookie("lang", "1", "/", "127.0.0.1"))
        Assert.Equal(Browser.Text("ChineseBig5", "Login_caption"), Caption(b.Get("/login.aspx")))
    End Sub

    <Fact>
    Public Sub ChangeLangPageSwitchesKeepsCookieAndReturns()
        Dim b As New Browser
        ' The switch redirects to rd and stores the choice in the lang cookie.
        Dim html As String = b.Get("/changeLang.aspx?lang=1&rd=login.aspx")
        Assert.EndsWith("/login.aspx", b.Url)
        Assert.Equal(Browser.Text("ChineseBig5", "Login_caption"), Caption(html))
        Assert.Equal("1", b.Cookies.GetCookies(New Uri(Browser.Site))("lang").Value)
    End Sub

    <Fact>
    Public Sub ChangeLangWithNonNumericLangKeepsTheLanguage()
        Dim b As New Browser
        ' Chinese is chosen first so a non-numeric lang can be seen to keep it.
        b.Get("/changeLang.aspx?lang=0&rd=login.aspx")
        Dim html As String = b.Get("/changeLang.aspx?lang=abc&rd=login.aspx")
        Assert.Equal(Browser.Text("Chinese", "Login_caption"), Caption(html))
    End Sub

    <Fact>
    Public Sub ChangeLangDoesNotFollowAnAddressOfAnotherSite()
        Dim b As New Browser
        ' A protocol-relative rd pointing to another host is not followed; the browser ends on the
        ' login page, whose name is compared without regard to case.
        b.Get("/changeLang.aspx?lang=2&rd=//example.org/x")
        Assert.EndsWith("/login.aspx", b.Url, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub LoginPageSwitchChangesLanguageForTheSession()
        Dim b As New Browser
        b.Get("/login.aspx")
        ' The login page's own switch posts act=changelang and answers with the new language, a
        ' hidden _LANG field and the cookie.
        Dim html As String = b.Submit("act=changelang", "langv=0")
        Assert.Equal(Browser.Text("Chinese", "Login_caption"), Caption(html))
        Assert.Contains("name=""_LANG"" id=""_LANG"" value=""0""", html)
        Assert.Equal("0", b.Cookies.GetCookies(New Uri(Browser.Site))("lang").Value)
        ' With the cookie expired, the session alone still keeps Chinese.
        b.Cookies.GetCookies(New Uri(Browser.Site))("lang").Expired = True
        Assert.Equal(Browser.Text("Chinese", "Login_caption"), Caption(b.Get("/login.aspx")))
    End Sub
End Class
