''' <summary>The mailbox frames, folder lists, reading, and the inbox's Delete, Kill, Empty and Move To.</summary>
Public Class InboxTests
    ''' <summary>A signed-in mailbox user with the given messages in the Inbox (the last one with an attachment if asked).</summary>
    Private Shared Function UserWithMail(ByVal b As Browser, ByVal Attach As Boolean, ByVal ParamArray Subjects() As String) As String
        ' Receiver and sender are two new mailboxes; messages are sent one at a time in the given
        ' order, and the file goes only on the last one when Attach is set.
        Dim email As String = Db.NewMailbox("secret1"), sender As String = Db.NewMailbox("x")
        For i As Integer = 0 To Subjects.Length - 1
            Mail.Send(sender, "x", email, Subjects(i), "body of " & Subjects(i), If(Attach And i = Subjects.Length - 1, "file.txt", Nothing))
        Next
        ' Sign-in type 3 is the mailbox-user option on the login page.
        SignInTests.SignIn(b, email, "secret1", 3)
        Return email
    End Function

    Private Shared Function MailId(ByVal Email As String, ByVal Table As String, ByVal Subject As String) As Long
        ' The table name is pasted into the SQL; the tests read the Inbox from tblMail and the
        ' Deleted folder, folder -4 and own folders from tblMail3, and the subject must pick out a
        ' single row.
        Return CLng(Db.Run("select m.id from " & Table & " m join tblUser u on u.id=m.u_id where u.email=@p0 and m.title=@p1", Email, Subject))
    End Function

    Private Shared Function MailFile(ByVal Email As String, ByVal Folder As Integer, ByVal Id As Long) As String
        ' A message's file is .eml named by its id, under the mail directory built from the
        ' address after its first four characters, then "ann", then the folder number.
        Return IO.Path.Combine(Mail.BinPath, "mailbox", Email.Substring(4), "ann", Folder.ToString(), Id & ".eml")
    End Function

    Private Shared Function UsedOf(ByVal Email As String) As Long
        ' used drops by exactly a message file's length when that message is killed, as the quota
        ' tests show.
        Return CLng(Db.Run("select used from tblUser where email=@p0", Email))
    End Function

    ''' <summary>The subjects listed on a folder page, in order.</summary>
    Private Shared Function Subjects(ByVal Html As String) As String()
        ' Subjects are taken from the text of the read.aspx links, so markup in a subject stays
        ' HTML-encoded, e.g. "a &lt;one&gt;".
        Return Regex.Matches(Html, "<a href=""read.aspx[^""]*"">([^<]*)</a>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub IndexOpensTopFolderMenuAndInbox()
        Dim b As New Browser
        UserWithMail(b, False)
        Dim html As String = b.Get("/mailbox/index.aspx")
        ' Carriage returns are removed so the title check holds whether the page uses CRLF or LF
        ' line ends.
        Assert.Contains("<title>" & vbLf & vbTab & Browser.Text("English", "APP_TITLE_MAILBOX"), html.Replace(vbCr, ""))
        ' Every frame source in the frameset is fetched and must load without an error page.
        For Each frame As Match In Regex.Matches(html, "<frame name=""[^""]*"" src=""([^""]*)""")
            Assert.DoesNotContain("Error", b.Get("/mailbox/" & frame.Groups(1).Value))
        Next
        Assert.Contains("inbox.aspx?folder=-4", b.Get("/mailbox/menu.htm"))
        Assert.Contains("compose.aspx?act=new", b.Get("/mailbox/top.aspx"))
        ' The Help link is looked up in b.Html, the top frame page just fetched, and opens in the
        ' main frame.
        Assert.Contains("Address book", b.Get("/mailbox/" & Regex.Match(b.Html, "<a href=""([^""]*)"" target=""main"">Help</a>").Groups(1).Value))
        Assert.Contains(">" & Browser.Text("English", "INBOX") & "<", b.Get("/mailbox/inbox.aspx"))
    End Sub

    <Fact>
    Public Sub FolderListPagesSortsAndMarksNewAndAttached()
        Dim b As New Browser
        ' The subjects are sent in the order b, a, c, and only "c three", the last, carries the
        ' attachment.
        Dim email As String = UserWithMail(b, True, "b two", "a <one>", "c three")
        ' viewcount=2 puts two messages on a page, so three messages fill two pages.
        Db.Run("update tblUser set viewcount=2 where email=@p0", email)
        ' The sender name is given quotes and markup to check that it is encoded both in the link
        ' text and inside the sendTo script call.
        Db.Run("update tblMail set from_name=@p0 where id=@p1", "Ann ""A"" <b>Lee</b>", MailId(email, "tblMail", "c three"))
        Dim html As String = b.Get("/mailbox/inbox.aspx")
        ' The default order is newest first: "c three" and "a <one>" on page 1, "b two" on page 2.
        Assert.Equal({"c three", "a &lt;one&gt;"}, Subjects(html))
        Assert.Contains(">Ann &quot;A&quot; &lt;b&gt;Lee&lt;/b&gt;</a>", html)
        ' After HTML-decoding and undoing backslash escapes, the onclick argument gives the raw
        ' name back, so the name is escaped for the script string as well as for HTML.
        Assert.StartsWith("sendTo('Ann ""A"" <b>Lee</b>','", Regex.Unescape(WebUtility.HtmlDecode(Regex.Match(html, "onclick=""(sendTo[^""]*)""").Groups(1).Value)))
        ' The total counts all three messages, not just those on the page.
        Assert.Contains(Browser.Text("English", "TOTAL_MAIL_CNT") & "3", html)
        ' Both listed messages are unread (status_5), and only "c three" has the attachment flag.
        Assert.Equal(2, Regex.Matches(html, "status_5.gif").Count)
        Assert.Equal(1, Regex.Matches(html, "flagnewatt.gif").Count)
        Assert.Equal({"b two"}, Subjects(b.Get("/mailbox/inbox.aspx?page=2")))
        ' Sorting by title first gives descending order, c then b, with "a <one>" on the next
        ' page.
        Assert.Equal({"c three", "b two"}, Subjects(b.Get("/mailbox/inbox.aspx?orderby=title")))
        Assert.Equal({"a &lt;one&gt;"}, Subjects(b.Get("/mailbox/" & Regex.Match(b.Html, "<a href=""([^""]*)"">&gt;</a>").Groups(1).Value)))
        ' A second click on a column reverses its order, and paging keeps it.
        Dim follow As Func(Of String, String()) = Function(link) Subjects(b.Get("/mailbox/" & Regex.Match(b.Html, "<a href=""([^""]*)"">" & link & "</a>").Groups(1).Value))
        ' Clicking Subject again reverses the order to ascending, and the > page link keeps it.
        Assert.Equal({"a &lt;one&gt;", "b two"}, follow("Subject"))
        Assert.Equal({"c three"}, follow("&gt;"))
        ' The first Date click gives newest first, the second reverses it to oldest first.
        Assert.Equal({"c three", "a &lt;one&gt;"}, follow("Date"))
        Assert.Equal({"b two", "a &lt;one&gt;"}, follow("Date"))
        ' A direct orderby=create_date request keeps the oldest-first order the last Date click
        ' left.
        Assert.Equal({"b two", "a &lt;one&gt;"}, Subjects(b.Get("/mailbox/inbox.aspx?orderby=create_date")))
        ' "c three" carries the attachment, so it leads the size order.
        Assert.Equal("c three", Subjects(b.Get("/mailbox/inbox.aspx?orderby=size"))(0))
        ' Reading "a <one>" marks it read, so one unread and one read icon remain on the page.
        b.Get("/mailbox/read.aspx?folder=0&id=" & MailId(email, "tblMail", "a <one>") & "&page=1")
        html = b.Get("/mailbox/inbox.aspx")
        Assert.Equal(1, Regex.Matches(html, "status_5.gif").Count)
        Assert.Equal(1, Regex.Matches(html, "status_6.gif").Count)
    End Sub

    <Fact>
    Public Sub ReadShowsTheMessageMarksItReadAndLinksItsSource()
        Dim b As New Browser
        Dim email As String = UserWithMail(b, True, "Look here")
        Dim id As Long = MailId(email, "tblMail", "Look here")
        Dim html As String = b.Get("/mailbox/read.aspx?folder=0&id=" & id & "&page=1")
        Assert.Contains(">Look here<", html)
        Assert.Contains(">" & email & "<", html)
        Assert.Contains("body of Look here", html)
        Assert.Contains(">file.txt<", html)
        ' Opening the message sets its isread bit.
        Assert.Equal(True, Db.Run("select isread from tblMail where id=@p0", id))
        ' The source link's href is HTML-decoded because a query string in an attribute has its &
        ' encoded.
        Dim source As String = b.Get("/mailbox/" & WebUtility.HtmlDecode(Regex.Match(html, "id=""lnkSource"" href=""([^""]*)""").Groups(1).Value))
        Assert.StartsWith("text/plain", b.ContentType)
        ' The source is served as plain text, byte for byte the stored .eml file.
        Assert.Equal(IO.File.ReadAllText(MailFile(email, 0, id)), source)
        ' Another user's message is not shown.
        Dim other As New Browser
        UserWithMail(other, False)
        ' The page text and the final URL are joined so the check passes whether the error page is
        ' served directly or reached by a redirect.
        Assert.Contains("/error.aspx", other.Get("/mailbox/read.aspx?folder=0&id=" & id) & other.Url)
    End Sub

    <Fact>
    Public Sub DeleteAndMoveCarryRowAndFileAcrossTheInboxTable()
        Dim b As New Browser
        Dim email As String = UserWithMail(b, False, "keep", "go")
        Dim used As Long = UsedOf(email), id As Long = MailId(email, "tblMail", "go")
        b.Get("/mailbox/inbox.aspx")
        ' act=del moves the message to Deleted: its row leaves tblMail for tblMail3 under a new id
        ' and its Inbox file is removed.
        b.Submit("act=del", "id=" & id)
        Assert.Equal({"keep"}, Subjects(b.Html))
        Dim deleted As Long = MailId(email, "tblMail3", "go")
        Assert.Equal({"0:keep", "-3:go"}, Mail.Mails(email))
        Assert.False(IO.File.Exists(MailFile(email, 0, id)))
        ' The deleted message is still readable from folder -3 under its tblMail3 id.
        Assert.Contains("body of go", b.Get("/mailbox/read.aspx?folder=-3&id=" & deleted))
        ' Deleting does not free quota; the message still counts in used.
        Assert.Equal(used, UsedOf(email))
        ' Between two tblMail3 folders the id stays.
        b.Get("/mailbox/inbox.aspx?folder=-3")
        ' A move from -3 to -4 stays within tblMail3, so the same id names the file in the -4
        ' directory.
        b.Submit("act=move", "id=" & deleted, "toFolder=-4")
        Assert.Equal({"0:keep", "-4:go"}, Mail.Mails(email))
        Assert.True(IO.File.Exists(MailFile(email, -4, deleted)))
        b.Get("/mailbox/inbox.aspx?folder=-4")
        ' Moving back to the Inbox gives the message a new tblMail id, which is why the file is
        ' looked up with a fresh MailId.
        b.Submit("act=move", "id=" & deleted, "toFolder=0")
        Assert.Equal({"go", "keep"}, Subjects(b.Get("/mailbox/inbox.aspx")))
        Assert.True(IO.File.Exists(MailFile(email, 0, MailId(email, "tblMail", "go"))))
        ' Moving between folders leaves used unchanged.
        Assert.Equal(used, UsedOf(email))
    End Sub

    <Fact>
    Public Sub KillAndEmptyFreeTheQuota()
        Dim b As New Browser
        Dim email As String = UserWithMail(b, False, "one", "two", "three")
        ' The file's length is taken before the kill, because the file is gone afterwards.
        Dim id As Long = MailId(email, "tblMail", "two"), size As Long = New IO.FileInfo(MailFile(email, 0, id)).Length
        Dim used As Long = UsedOf(email)
        b.Get("/mailbox/inbox.aspx")
        b.Submit("act=kill", "id=" & id)
        ' Killing removes the message for good and takes its file length off used.
        Assert.Equal(used - size, UsedOf(email))
        Assert.False(IO.File.Exists(MailFile(email, 0, id)))
        Assert.Equal({"three", "one"}, Subjects(b.Html))
        ' Empty as folder.aspx posts it (postClear), without the inbox's own form.
        b.Get("/mailbox/folder.aspx")
        ' The folder page's form is pointed at the inbox, so the post carries act=empty and
        ' folder=0 as the postClear script would send them.
        b.Html = b.Html.Replace("action=""Folder_X.aspx""", "action=""inbox.aspx?folder=0""")
        b.Submit("act=empty", "folder=0")
        Assert.Empty(Mail.Mails(email))
        ' Emptying the only remaining folder brings used down to zero.
        Assert.Equal(0L, UsedOf(email))
    End Sub

    <Fact>
    Public Sub OwnFoldersAreCreatedRenamedAndDeletedThroughFolderX()
        Dim b As New Browser
        Dim email As String = UserWithMail(b, False, "stays", "filed")
        ' Creating a folder redirects to the folder list, which offers a postDel call with the new
        ' folder's id.
        Dim html As String = b.Get("/mailbox/Folder_X.aspx?act=new&fname=Work")
        Assert.EndsWith("/mailbox/Folder.aspx", b.Url)
        Dim folder As Long = CLng(Db.Run("select f.id from tblUserFolder f join tblUser u on u.id=f.u_id where u.email=@p0 and folder_name='Work'", email))
        Assert.Contains("postDel('" & folder & "')", html)
        ' A name of a single space counts as blank and is refused with FOLDER_NAME_REQ.
        Assert.Equal(Browser.Text("English", "FOLDER_NAME_REQ"), SignInTests.Message(b.Get("/mailbox/Folder_X.aspx?act=new&fname=%20")))
        ' A second folder with an existing name is refused with EXIST_FOLDER filled with that
        ' name.
        Assert.Equal(String.Format(Browser.Text("English", "EXIST_FOLDER"), "Work"), SignInTests.Message(b.Get("/mailbox/Folder_X.aspx?act=new&fname=Work")))
        Assert.Contains(">Jobs</a>", b.Get("/mailbox/Folder_X.aspx?act=rename&folder=" & folder & "&fname=Jobs"))
        ' Deleting system folder -1 through Folder_X ends on the error page.
        Assert.Contains("/error.aspx", b.Get("/mailbox/Folder_X.aspx?act=del&folder=-1") & b.Url)
        ' A message filed into the folder and one in Deleted.
        b.Get("/mailbox/inbox.aspx")
        b.Submit("act=move", "id=" & MailId(email, "tblMail", "filed"), "toFolder=" & folder)
        b.Submit("act=del", "id=" & MailId(email, "tblMail", "stays"))
        html = b.Get("/mailbox/folder.aspx")
        ' The renamed folder shows 1 in both count columns for the single message filed in it.
        Assert.Matches(">Jobs</a></td>\s*<td>1</td><td>1</td>", html)
        ' A message filed in an own folder lives in tblMail3, with its file under that folder's
        ' directory.
        Dim size As Long = New IO.FileInfo(MailFile(email, folder, MailId(email, "tblMail3", "filed"))).Length
        Dim used As Long = UsedOf(email)
        ' Deleting the folder deletes its messages with it, frees their file size from used and
        ' leaves the Deleted folder alone.
        b.Get("/mailbox/Folder_X.aspx?act=del&folder=" & folder)
        Assert.Equal(used - size, UsedOf(email))
        Assert.Equal({"-3:stays"}, Mail.Mails(email))
        ' The id 1 only serves to build a path; its directory is the folder's, which must be gone.
        Assert.False(IO.Directory.Exists(IO.Path.GetDirectoryName(MailFile(email, folder, 1))))
        Assert.DoesNotContain("Jobs", b.Html)
    End Sub
End Class
