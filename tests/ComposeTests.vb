''' <summary>Writing mail in mailbox/compose.aspx: send, draft, attachments, address picker, reply and forward.</summary>
Public Class ComposeTests
    ''' <summary>A signed-in user and a second mailbox in the same domain; returns the second address.</summary>
    Public Shared Function TwoUsers(ByVal b As Browser, ByRef Sender As String) As String
        ' NewMailbox returns "ann@" plus the domain, so Substring(4) leaves only the domain.
        Sender = Db.NewMailbox("secret1")
        Dim domain As String = Sender.Substring(4)
        ' Bob is stored the way NewMailbox stores ann, with secret2 as his password. He sits in
        ' the sender's domain, which the address-list test relies on.
        Db.Run("insert into tblUser ([user], [domain], pass, [path]) values ('bob', @p0, @p1, '')", domain, BrisaTo.DES.Encrypt("secret2", "CHANGEME", ""))
        SignInTests.SignIn(b, Sender, "secret1", 3)
        Return "bob@" & domain
    End Function

    ''' <summary>Opens compose.aspx?Query and posts it with the given fields (HTML editor and sent copy on unless given).</summary>
    Public Shared Function Compose(ByVal b As Browser, ByVal Query As String, ByVal ParamArray Values() As String) As String
        b.Get("/mailbox/compose.aspx?" & Query)
        ' The defaults come first, so a caller's pair overrides them in Submit's dictionary.
        ' FailedSendSaysSoOnce passes "chkSave_sentmsg=" to send that field empty.
        Return b.Submit({"chkHTML=on", "chkSave_sentmsg=on"}.Concat(Values).ToArray())
    End Function

    ''' <summary>Posts a file to add_attach.aspx as its upload form does.</summary>
    Private Shared Function Upload(ByVal b As Browser, ByVal Name As String, ByVal Data As String) As String
        Dim html As String = b.Get("/mailbox/add_attach.aspx")
        ' Only the view state is carried over, taken from an input whose name precedes its value.
        Dim viewState As String = Regex.Match(html, "name=""__VIEWSTATE""[^>]*value=""([^""]*)""").Groups(1).Value
        ' This post bypasses Browser.Send, so b's Url and Html stay as they were, and the response
        ' body (the attachment list) is returned. Sharing b.Cookies ties the upload to the
        ' signed-in session.
        Dim req As HttpWebRequest = WebRequest.Create(Browser.Site & "/mailbox/add_attach.aspx")
        req.CookieContainer = b.Cookies
        req.Method = "POST"
        req.ContentType = "multipart/form-data; boundary=xyzzy"
        ' The multipart body is built by hand. Parts are separated by "--xyzzy" and closed by
        ' "--xyzzy--", so Data must not contain that line.
        Dim body As String = "--xyzzy" & vbCrLf & "Content-Disposition: form-data; name=""__VIEWSTATE""" & vbCrLf & vbCrLf & viewState & vbCrLf & _
            "--xyzzy" & vbCrLf & "Content-Disposition: form-data; name=""uploadfile""; filename=""" & Name & """" & vbCrLf & _
            "Content-Type: text/plain" & vbCrLf & vbCrLf & Data & vbCrLf & "--xyzzy--" & vbCrLf
        Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(body)
        req.GetRequestStream().Write(bytes, 0, bytes.Length)
        ' Unlike Send, an error status here throws a WebException.
        Using res As WebResponse = req.GetResponse()
            Return New IO.StreamReader(res.GetResponseStream()).ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub SendingReachesToCcAndBccAndKeepsTheSentCopy()
        Dim b As New Browser, sender As String = Nothing
        Dim bob As String = TwoUsers(b, sender)
        Dim carl As String = Db.NewMailbox("x"), dora As String = Db.NewMailbox("x")
        ' The To value quotes a display name that holds "&". The Cc value ends in ";;". Priority
        ' and charset are checked later in the stored file.
        Compose(b, "act=new", "headerto=""Bob & Beta"" <" & bob & ">;", "headercc=" & carl & ";;", "headerbcc=" & dora, "headersubject=Hello Bob", "htmlEditor=<b>hi</b>", "Priority=1", "charset=gb2312", "btnSend=Send")
        Assert.Contains("/Hint.aspx", b.Url)
        Assert.Contains(Browser.Text("English", "SEND_MAIL_OK"), SignInTests.Message(b.Html))
        ' The result page must not show a line break escaped as text.
        Assert.DoesNotContain("&lt;br&gt;", b.Html)
        Assert.Equal({"0:Hello Bob"}, Mail.Mails(bob))
        Assert.Equal({"0:Hello Bob"}, Mail.Mails(carl))
        Assert.Equal({"0:Hello Bob"}, Mail.Mails(dora))
        ' The sender's copy is filed under folder -2, the folder inbox.aspx lists for sent mail
        ' below.
        Assert.Equal({"-2:Hello Bob"}, Mail.Mails(sender))
        ' All recipients are local, so nothing is queued as outbound mail for the sender.
        Assert.Equal(0, CInt(Db.Run("select count(*) from tblExMail e join tblUser u on u.id=e.u_id where u.email=@p0", sender)))
        ' A stored message lives at mailbox/<domain>/<user>/<folder>/<id>.eml under BinPath. Bob
        ' has one message, so the scalar is its id.
        Dim raw As String = IO.File.ReadAllText(IO.Path.Combine(Mail.BinPath, "mailbox", bob.Substring(4), "bob", "0", Db.Run("select m.id from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0", bob) & ".eml"))
        Assert.Contains("X-Priority: 1", raw)
        Assert.Contains("To: Bob & Beta <" & bob & ">", raw)
        Assert.Contains("text/html; charset=gb2312", raw)
        Dim sent As String = b.Get("/mailbox/inbox.aspx?folder=-2")
        ' In the sent list, the name and the angle brackets around the address are HTML-escaped.
        Assert.Contains(">Bob &amp; Beta&lt;" & bob & "&gt;", sent)
    End Sub

    <Fact>
    Public Sub TextMessageWithoutSentCopy()
        Dim b As New Browser, sender As String = Nothing
        Dim bob As String = TwoUsers(b, sender)
        b.Get("/mailbox/compose.aspx?act=new")
        ' This postback comes back with a plain-text txtEditor. The next Submit reads its form
        ' from the new Html.
        b.Submit("chkHTML=on", "Button1=x")
        Assert.Contains("txtEditor", b.Html)
        ' No chkSave_sentmsg pair is given here, and the sender is expected to keep no copy.
        b.Submit("headerto=" & bob, "headersubject=Plain", "txtEditor=line one", "btnSend2=Send")
        Assert.Equal({"0:Plain"}, Mail.Mails(bob))
        Assert.Empty(Mail.Mails(sender))
        Dim file As String = IO.Path.Combine(Mail.BinPath, "mailbox", bob.Substring(4), "bob", "0", Db.Run("select m.id from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0", bob) & ".eml")
        ' The body is trimmed because the stored text may end in line breaks.
        Assert.Equal("line one", New BrisaTo.Mime.MimeParser(file).BodyText.Trim())
    End Sub

    <Fact>
    Public Sub AttachmentsAddedAndRemovedInAddAttachGoWithTheMessageOnly()
        Dim b As New Browser, sender As String = Nothing
        Dim bob As String = TwoUsers(b, sender)
        ' The compose form and its Url are kept because the b.Get at 190 replaces them. Upload
        ' does not.
        Dim form As String = b.Get("/mailbox/compose.aspx?act=new"), url As String = b.Url
        Upload(b, "a.txt", "aaa")
        Upload(b, "b.txt", "bbb")
        ' The list page reports the count of attachments held for the session.
        Dim list As String = Upload(b, "c,d.txt", "ccc")
        Assert.Contains("3 " & Browser.Text("English", "ATTACHMENT"), list)
        b.Get("/mailbox/add_attach.aspx")
        ' Names in del are comma-separated, so the file whose name holds a comma is written with
        ' "|". Three uploads minus two leave one.
        b.Submit("act=del", "del=a.txt,c|d.txt")
        Assert.Contains("1 " & Browser.Text("English", "ATTACHMENT"), b.Html)
        ' Restoring Html and Url makes Submit post the compose form captured before the uploads,
        ' with its hidden fields.
        b.Html = form : b.Url = url
        b.Submit("chkHTML=on", "chkSave_sentmsg=on", "headerto=" & bob, "headersubject=With file", "htmlEditor=x", "btnSend=Send")
        Dim html As String = b.Get("/mailbox/inbox.aspx?folder=-2")
        Assert.Contains("flagnewatt.gif", html)
        ' The next message starts without them.
        Compose(b, "act=new", "headerto=" & bob, "headersubject=No file", "htmlEditor=x", "btnSend=Send")
        ' Signing in as bob moves b's session to his mailbox.
        SignInTests.SignIn(b, bob, "secret2", 3)
        html = b.Get("/mailbox/inbox.aspx?orderby=title")
        ' The attachment icon must come before "With file" within that message's row, with line
        ' breaks allowed between them.
        Assert.Matches("flagnewatt.gif[^\n]*\n*[^\n]*With file", html)
        ' The href is HTML-decoded because its query separators are written as "&amp;".
        Dim read As String = b.Get("/mailbox/" & WebUtility.HtmlDecode(Regex.Match(html, "href=""(read.aspx[^""]*)"">With file").Groups(1).Value))
        Assert.Contains(">b.txt<", read)
        Assert.DoesNotContain("a.txt", read)
        read = b.Get("/mailbox/" & WebUtility.HtmlDecode(Regex.Match(html, "href=""(read.aspx[^""]*)"">No file").Groups(1).Value))
        ' The second message carries no attachment, so sending the first one emptied the session's
        ' list.
        Assert.DoesNotContain("b.txt", read)
    End Sub

    <Fact>
    Public Sub AddressListOffersTheDomainsUsersAndThePersonalBook()
        Dim b As New Browser, sender As String = Nothing
        Dim bob As String = TwoUsers(b, sender)
        ' The personal address-book row belongs to the sender only.
        Db.Run("insert into tblAddress (u_id, all_Name, email) select id, 'Zed', 'zed@example.org' from tblUser where email=@p0", sender)
        Dim html As String = b.Get("/mailbox/address_list.aspx")
        ' The default list holds the domain's users and passes bob's address as both name and
        ' address.
        Assert.Contains("selectIt(""" & bob & """,""" & bob & """)", html)
        Assert.DoesNotContain("zed", html)
        ' With act=p, the page lists the personal book instead, so Zed appears and bob does not.
        html = b.Get("/mailbox/address_list.aspx?act=p")
        Assert.Contains("selectIt(""Zed"",""zed@example.org"")", html)
        Assert.DoesNotContain(bob, html)
    End Sub

    ''' <summary>
    ''' Each row gives the To value, the language key of the expected message, and the text put into
    ''' its {0}. An empty To gets RCPT_REQ. A bare "&amp;" or an unclosed "&lt;" gets ERR_EMAIL_ADDR
    ''' naming the input.
    ''' </summary>
    <Theory>
    <InlineData("", "RCPT_REQ", "")>
    <InlineData("bob&co.example", "ERR_EMAIL_ADDR", "bob&co.example")>
    <InlineData("Bob <bob@x.example", "ERR_EMAIL_ADDR", "Bob <bob@x.example")>
    Public Sub BadRecipientsAreRefusedWithTheirMessage(ByVal [To] As String, ByVal Key As String, ByVal Arg As String)
        Dim b As New Browser, sender As String = Nothing
        TwoUsers(b, sender)
        Compose(b, "act=new", "headerto=" & [To], "headersubject=x", "htmlEditor=x", "btnSend=Send")
        Assert.Contains("/error.aspx", b.Url)
        Assert.Equal(String.Format(Browser.Text("English", Key), Arg), SignInTests.Message(b.Html))
        Assert.Empty(Mail.Mails(sender))
    End Sub

    <Fact>
    Public Sub FailedSendSaysSoOnce()
        Dim b As New Browser, sender As String = Nothing
        Dim bob As String = TwoUsers(b, sender)
        ' The stored password is changed after sign-in, and this send is expected to fail. The
        ' session itself still loads compose.aspx.
        Db.Run("update tblUser set pass=@p1 where email=@p0", sender, BrisaTo.DES.Encrypt("changed", "CHANGEME", ""))
        Dim html As String = Compose(b, "act=new", "headerto=" & bob, "headersubject=x", "htmlEditor=x", "btnSend=Send", "chkSave_sentmsg=")
        ' The failure must raise exactly one alert, and it must carry SEND_MAIL_FAILED.
        Assert.Equal(1, Regex.Matches(html, "alert\(").Count)
        Assert.Contains("alert(""" & Browser.Text("English", "SEND_MAIL_FAILED"), html)
        Assert.Empty(Mail.Mails(bob))
    End Sub

    <Fact>
    Public Sub DraftIsSavedToDraft()
        Dim b As New Browser, sender As String = Nothing
        TwoUsers(b, sender)
        ' An empty To does not stop a draft; the draft goes to folder -1.
        Compose(b, "act=new", "headerto=", "headersubject=Later", "htmlEditor=not yet", "btnSave=Save")
        Assert.Contains(Browser.Text("English", "SAVE_MAIL_OK"), SignInTests.Message(b.Html))
        Assert.Equal({"-1:Later"}, Mail.Mails(sender))
        Assert.Contains(">Later</a>", b.Get("/mailbox/inbox.aspx?folder=-1"))
    End Sub

    <Fact>
    Public Sub ReplyAndForwardFromTheReadPagePrefillCompose()
        Dim b As New Browser, sender As String = Nothing
        Dim bob As String = TwoUsers(b, sender)
        Compose(b, "act=new", "headerto=" & bob, "headersubject=Question", "htmlEditor=<i>why?</i>", "btnSend=Send")
        SignInTests.SignIn(b, bob, "secret2", 3)
        ' Bob has just this one message, so the scalar is its id.
        Dim id As Object = Db.Run("select m.id from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0", bob)
        Dim read As String = b.Get("/mailbox/read.aspx?folder=0&id=" & id & "&page=1")
        ' Reply and Forward post the page's reply form as its script does.
        Dim post As Func(Of String(), String) = Function(values)
                                                    ' The read page is reloaded each time because Submit
                                                    ' replaced b.Html with the compose page.
                                                    b.Get("/mailbox/read.aspx?folder=0&id=" & id & "&page=1")
                                                    ' Cutting Html at the reply form makes Submit take
                                                    ' that form's action and only the hidden fields
                                                    ' after it.
                                                    b.Html = b.Html.Substring(b.Html.IndexOf("<form name=""reply"""))
                                                    Return b.Submit(values)
                                                End Function
        Assert.Contains("javascript:replyTo(", read)
        Dim html As String = post({"act=reply"})
        Assert.Contains("value=""" & sender & """", html)
        Assert.Contains("value=""Re: Question""", html)
        ' The quoted original is HTML-escaped inside the prefilled editor.
        Assert.Contains("&lt;i&gt;why?&lt;/i&gt;", html)
        html = post({"act=forward", "headerto="})
        Assert.Contains("value=""Question""", html)
        Assert.Contains("&lt;i&gt;why?&lt;/i&gt;", html)
        ' With addorigin=0, the original is left out, and reprefix replaces "Re: ".
        Db.Run("update tblUser set addorigin=0, reprefix='AW: ' where email=@p0", bob)
        html = post({"act=reply"})
        Assert.Contains("value=""AW: Question""", html)
        Assert.DoesNotContain("why?", html)
    End Sub
End Class
