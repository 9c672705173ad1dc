''' <summary>error.aspx, Hint.aspx and default.aspx, through the running site.</summary>
Public Class PageTests
    <Fact>
    Public Sub ErrorPageShowsTheMessageAndLeadsOnInTheTopWindow()
        ' The err text with an encoded "<b>" must be shown HTML-encoded, and _top=1 adds
        ' target="_top" to the link to rd.
        Dim html As String = New Browser().Get("/error.aspx?err=Wrong%20%3Cb%3E&rd=login.aspx&_top=1")
        Assert.Contains("<span id=""lblMessage"">Wrong &lt;b&gt;</span>", html)
        Assert.Contains("href=""login.aspx"" target=""_top""", html)
    End Sub

    <Fact>
    Public Sub HintPageShowsTheMessageAndGoesBackWithoutRd()
        ' The msg is percent-encoded UTF-8. An empty rd turns the link into history.back().
        Dim html As String = New Browser().Get("/Hint.aspx?msg=%E5%AE%8C%E6%88%90&rd=")
        Assert.Contains("<span id=""lblMessage"">完成</span>", html)
        Assert.Contains("href=""javascript:history.back()""", html)
    End Sub

    <Fact>
    Public Sub DefaultPageWithoutSessionGoesToLogin()
        Dim b As New Browser
        b.Get("/default.aspx")
        Assert.EndsWith("/login.aspx", b.Url)
    End Sub
End Class
