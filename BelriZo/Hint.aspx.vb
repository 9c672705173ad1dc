''' <summary>
''' Hint.aspx (Globals.HintTo): shows msg and leads on to rd, or back when rd is empty.
''' </summary>
Public Class Hint
    Inherits PageBase

    Protected WithEvents lblMessage As Label
    Protected WithEvents lnkNext As HyperLink

    Protected Overridable ReadOnly Property Message() As String
        Get
            Return Request("msg")
        End Get
    End Property

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim rd As String = Request("rd") & ""
        ' Callers break their message into lines with <br> (Compose's failed recipients, domain_share).
        lblMessage.Text = Server.HtmlEncode(Message).Replace("&lt;br&gt;", "<br>")
        If rd = "" Then
            lnkNext.Text = GetFieldValue("RETURN")
            lnkNext.NavigateUrl = "javascript:history.back()"
        Else
            lnkNext.Text = GetFieldValue("CONTINUE")
            lnkNext.NavigateUrl = rd
            ' Globals.EndTo asks for the top window when the caller sits in a frame.
            If Request("_top") = "1" Then lnkNext.Target = "_top"
        End If
    End Sub
End Class

''' <summary>
''' error.aspx (Globals.EndTo, EndOut): shows err and leads on as Hint.aspx does.
''' </summary>
Public Class ErrorPage
    Inherits Hint

    Protected Overrides ReadOnly Property Message() As String
        Get
            Return Request("err")
        End Get
    End Property
End Class
