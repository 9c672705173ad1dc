' Switches the interface language from the request's lang value, then redirects. Page load calls
' the switch directly. It asks LangStr to change the language, copies Session("lang") into the
' page's Lang and into a cookie, and redirects to rd only when IsLocalUrl accepts it; otherwise it
' redirects to Login.aspx.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class ChangeLang
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

#Region "页面加载"
    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Call ChangeTo_Click()

    End Sub
#End Region

#Region "切换语言"
    Protected Sub ChangeTo_Click()
        Dim DBid As Integer
        Dim tolang As String = Request("lang")

        If tolang = "1" Then
            DBid = 1
        ElseIf tolang = "2" Then
            DBid = 2
        Else
            DBid = 0
        End If

        LangStr.ChangeLang(tolang)

        ' This is read after ChangeLang, so the page and the cookie hold whatever session value
        ' the switch leaves.
        Lang = Session("lang")

        Response.Cookies("lang").Value = Session("lang")
        ' Expiry counts from midnight today, so the cookie lasts 365 days from the start of the
        ' current day.
        Response.Cookies("lang").Expires = DateTime.Today.AddDays(365)

        Dim rd As String = Request("rd")
        If rd IsNot Nothing AndAlso IsLocalUrl(rd) Then
            Response.Redirect(rd)
        Else
            Response.Redirect("Login.aspx")
        End If
    End Sub

    Private Shared Function IsLocalUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        For Each ch As Char In url
            ' Any control character or backslash rejects the whole URL.
            If Char.IsControl(ch) OrElse ch = "\"c Then Return False
        Next
        ' A leading "//" would name another host, so it is refused along with leading whitespace.
        If Char.IsWhiteSpace(url.Chars(0)) OrElse url.StartsWith("//") Then Return False
        Dim colon As Integer = url.IndexOf(":"c)
        If colon >= 0 Then
            Dim sep As Integer = url.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
            If sep < 0 OrElse colon < sep Then Return False
        End If
        Return True
    End Function
#End Region


End Class
