''' <summary>
''' read.aspx?folder=&amp;id=&amp;page= (linked from every subject of inbox.aspx): shows one message
''' of the user's store, marks it read, and links Reply/Forward into compose.aspx and its source
''' into mail_source.aspx.
''' </summary>
Public Class Read
    Inherits PageBaseMailbox

    Protected WithEvents lblFrom, lblTo, lblCc, lblDate, lblSubject, lblAttach As Label
    Protected WithEvents ltrBody, ltrReply As Literal
    Protected WithEvents lnkReply, lnkForward, lnkSource, lnkBack As HyperLink

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim folder As Long = CLng(Request("folder"))
        Dim id As Long = CLng(Request("id"))
        ' The Inbox is tblMail, every other folder tblMail3.
        Dim tblName As String = IIf(folder = 0, "tblMail", "tblMail3")
        Dim db As New LocalDataInterface
        Dim dt As DataTable = db.GetTable("select create_date from " & tblName & " where id=@id and folder_id=@folder_id and u_id=@u_id", _
            CommandType.Text, New Pair("@id", id), New Pair("@folder_id", folder), New Pair("@u_id", UserID))
        Dim file As String = Path & "\" & folder & "\" & id & ".eml"
        If dt.Rows.Count = 0 OrElse Not IO.File.Exists(file) Then EndOut(GetFieldValue("NOT_EXIST"))
        db.DalCommands.ExecuteNonQuery("update " & tblName & " set isread=1 where id=@id", CommandType.Text, New Pair("@id", id))

        Dim m As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(file)
        lblFrom.Text = Server.HtmlEncode(m.From.ToString())
        lblTo.Text = Server.HtmlEncode(m.To.ToString())
        lblCc.Text = Server.HtmlEncode(m.Cc.ToString())
        lblDate.Text = Globals.PrintDate(dt.Rows(0)("create_date"))
        lblSubject.Text = Server.HtmlEncode(m.Subject)
        Dim body As String = m.HtmlBody
        Dim html As String = "on"
        If body Is Nothing Then
            body = m.TextBody & ""
            html = ""
            ltrBody.Text = Server.HtmlEncode(body).Replace(vbLf, "<br>")
        Else
            ltrBody.Text = body
        End If
        For Each a As MimeKit.MimeEntity In m.Attachments
            Dim name As String = a.ContentType.Name
            If a.ContentDisposition IsNot Nothing AndAlso a.ContentDisposition.FileName IsNot Nothing Then name = a.ContentDisposition.FileName
            lblAttach.Text &= IIf(lblAttach.Text <> "", "; ", "") & Server.HtmlEncode(name)
        Next

        Dim from As String = ""
        If m.From.Mailboxes.Count > 0 Then from = m.From.Mailboxes(0).Address
        ' Reply and Forward post the message to compose (replyTo in the markup): in a link's URL a
        ' longer message would pass the length a request line may have.
        lnkReply.NavigateUrl = "javascript:replyTo('reply')"
        lnkForward.NavigateUrl = "javascript:replyTo('forward')"
        For Each f As String() In {New String() {"act", ""}, New String() {"headerto", from}, New String() {"headersubject", m.Subject & ""}, New String() {"useHtmlTag", html}, New String() {"message", body}}
            ltrReply.Text &= "<input type=""hidden"" name=""" & f(0) & """ value=""" & Server.HtmlEncode(f(1)).Replace(vbCr, "&#13;").Replace(vbLf, "&#10;") & """ />"
        Next
        lnkSource.NavigateUrl = "mail_source.aspx?folder=" & folder & "&id=" & id
        lnkBack.NavigateUrl = "inbox.aspx?folder=" & folder & "&page=" & Server.UrlEncode(Request("page") & "")
    End Sub
End Class
