''' <summary>The net disk of a mailbox (mailbox/disk/), driven through the running site.</summary>
Public Class DiskTests
    Private Const Disk As String = "/mailbox/disk/"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test has its own Browser; all the helpers
    ''' below share its current page, cookies and Url.
    ''' </summary>
    Private b As New Browser
    ''' <summary>The disk folder of the signed-in user in the site's data folder.</summary>
    Private Files As String

    ''' <summary>Signs in a new mailbox user whose disk has this quota (bytes; 0 none, -1 unlimited).</summary>
    Private Sub SignIn(ByVal Quota As Long)
        ' The quota is stored in the user's row before sign-in and before any disk page is
        ' requested.
        Dim email As String = Db.NewMailbox("secret1")
        Db.Run("update tblUser set disk_size=@p0 where email=@p1", Quota, email)
        SignInTests.SignIn(b, email, "secret1", 3)
        ' Path.Combine throws if SITE_WEB is unset; the folder uses the address from its fifth
        ' character on, and it must match where the site keeps this user's files.
        Files = IO.Path.Combine(Environment.GetEnvironmentVariable("SITE_WEB"), "..", "data", "mailbox", email.Substring(4), "ann", "files")
    End Sub

    Private Function Place(ByVal Name As String, ByVal Text As String) As String
        ' Writes straight to the file system, not through the site; since Name may hold "..",
        ' "../secret.txt" lands in the folder above Files, outside the disk.
        Dim f As String = IO.Path.Combine(Files, Name)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(f))
        IO.File.WriteAllText(f, Text)
        Return f
    End Function

    Private Shared Function Enc(ByVal Value As String) As String
        ' UrlEncode gives lowercase escapes: "\docs" becomes "%5cdocs" and "R&D" becomes "R%26D";
        ' the share-list regex further down depends on this exact form.
        Return Web.HttpUtility.UrlEncode(Value)
    End Function

    ''' <summary>Opens a folder of the file list and posts its form with the given fields.</summary>
    Private Function Act(ByVal Folder As String, ByVal ParamArray Values() As String) As String
        ' Submit posts the form of the page just loaded, so the folder page must be fetched first.
        b.Get(Disk & "disk_main.aspx?path=" & Enc(Folder))
        Return b.Submit(Values)
    End Function

    Private Function Message() As String
        Return SignInTests.Message(b.Html)
    End Function

    Private Shared Function Text(ByVal Key As String) As String
        Return Browser.Text("English", Key)
    End Function

    ''' <summary>Posts the upload form of a folder with files given as "name=text", as a browser does; returns the hint.</summary>
    Private Function Upload(ByVal Folder As String, ByVal ParamArray Items() As String) As String
        ' The form is built by hand because every file field needs a filename and content; the
        ' page is loaded first for its hidden fields and its Url.
        b.Get(Disk & "disk_upload.aspx?path=" & Enc(Folder))
        ' A fresh 32-hex-digit GUID keeps the boundary out of any field or file text.
        Dim boundary As String = "----disk" & Guid.NewGuid().ToString("N")
        Dim body As New System.Text.StringBuilder
        ' Hidden inputs must list type, then name, then value; values are HTML-decoded because the
        ' page encodes them inside attributes.
        For Each m As Match In Regex.Matches(b.Html, "<input type=""hidden"" name=""([^""]*)""[^>]*value=""([^""]*)""")
            body.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & m.Groups(1).Value & """" & vbCrLf & vbCrLf & Web.HttpUtility.HtmlDecode(m.Groups(2).Value) & vbCrLf)
        Next
        ' All five file inputs are always sent; item i fills input i+1, and the hint numbers the
        ' inputs from 1.
        Dim inputs() As String = {"file1", "File2", "File3", "File4", "File5"}
        For i As Integer = 0 To 4
            ' Adding "=" ensures two parts: "b.csv=x,y" gives "b.csv" and "x,y", while "" or a
            ' missing item gives an empty name and text, as for an unused field; text past a
            ' second "=" is lost.
            Dim item() As String = (If(i < Items.Length, Items(i), "") & "=").Split("="c)
            body.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & inputs(i) & """; filename=""" & item(0) & """" & vbCrLf & _
                "Content-Type: application/octet-stream" & vbCrLf & vbCrLf & item(1) & vbCrLf)
        Next
        body.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""Button1""" & vbCrLf & vbCrLf & "Upload" & vbCrLf & "--" & boundary & "--" & vbCrLf)
        ' The browser's cookie container keeps the signed-in session, and b.Url still holds the
        ' folder in its query string.
        Dim req As HttpWebRequest = WebRequest.Create(b.Url)
        req.CookieContainer = b.Cookies
        req.Method = "POST"
        req.ContentType = "multipart/form-data; boundary=" & boundary
        Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(body.ToString())
        req.GetRequestStream().Write(data, 0, data.Length)
        Using res As WebResponse = req.GetResponse()
            ' HttpWebRequest follows redirects by default; the final page replaces b.Html so that
            ' Message reads the hint from it.
            b.Html = New IO.StreamReader(res.GetResponseStream()).ReadToEnd()
        End Using
        Return Message()
    End Function

    <Fact>
    Public Sub OpeningTheDiskShowsFolderTreeFilesWithSizesAndIconsAndTheQuota()
        ' 1536 bytes / 1024 = 1.50 KB used, out of a 1048576-byte quota shown as 1.00 MB.
        SignIn(1048576)
        Place("docs/report.txt", New String("x"c, 1536))
        ' Without RegexOptions.Singleline the ".*" cannot cross lines, so both frames must sit on
        ' one line, folder tree first.
        Assert.Matches("name=""disk_folder"" src=""disk_folder.aspx"".*name=""disk_main"" src=""disk_main.aspx""", b.Get(Disk & "index.aspx"))
        Assert.Contains("href=""../index.aspx"" target=""_top""", b.Get(Disk & "Disk.aspx"))
        b.Get(Disk & "disk_folder.aspx")
        Assert.Contains("href=""disk_main.aspx?path=" & Enc("\docs") & """ target=""disk_main""", b.Html)
        Assert.Contains(">" & Text("FIGURE") & ": 1.50 KB / 1.00 MB<", b.Html)
        ' The file list links subfolders with a doubled backslash, unlike the tree; the Replace
        ' lets "Disk_main" match as well.
        Assert.Contains("href=""disk_main.aspx?path=" & Enc("\\docs") & """>docs</a>", b.Get(Disk & "disk_main.aspx").Replace("Disk_main", "disk_main"))
        b.Get(Disk & "disk_main.aspx?path=" & Enc("\docs"))
        Dim row As String = Regex.Match(b.Html, "<tr><td><input type=""checkbox"" name=""file"" value=""report.txt"".*</tr>").Value
        Assert.Contains("<td align=right>1.50 KB</td>", row)
        ' Backslashes become slashes; the .txt icon is then fetched to check that it is served as
        ' a GIF.
        Dim icon As String = Regex.Match(row, "<img src=([^>]*)>").Groups(1).Value.Replace("\", "/")
        Assert.Equal("/images/disk/filetype/txt.gif", icon)
        b.Get(icon)
        Assert.Equal("image/gif", b.ContentType)
    End Sub

    <Fact>
    Public Sub AFolderAndATextFileAreCreatedRenamedAndDeleted()
        SignIn(1048576)
        Act("\", "act=newfolder", "newfolder=plans")
        Assert.True(IO.Directory.Exists(IO.Path.Combine(Files, "plans")))
        Assert.Contains("id=""_DEL_CONFIRM""", b.Html)
        Act("\plans", "act=newfile", "newfolder=todo")
        Assert.True(IO.File.Exists(IO.Path.Combine(Files, "plans", "todo.txt")))
        Act("\plans", "act=rnfile", "oldfile=todo.txt", "newfile=done.txt")
        ' Only done.txt remains, so renaming did not leave a copy behind.
        Assert.Equal({"done.txt"}, IO.Directory.GetFiles(IO.Path.Combine(Files, "plans")).Select(Function(f) IO.Path.GetFileName(f)))
        Act("\", "act=rnfolder", "oldfolder=plans", "newfolder=old plans")
        Assert.True(IO.File.Exists(IO.Path.Combine(Files, "old plans", "done.txt")))
        Act("\old plans", "act=del", "file=done.txt")
        Assert.Empty(IO.Directory.GetFiles(IO.Path.Combine(Files, "old plans")))
        Act("\", "act=del", "folder=old plans")
        Assert.Empty(IO.Directory.GetDirectories(Files))
    End Sub

    <Fact>
    Public Sub ExistingAndInvalidNamesAreRefused()
        SignIn(1048576)
        Place("a/note.txt", "")
        Place("b.txt", "")
        Act("\", "act=newfolder", "newfolder=a")
        Assert.Equal(Text("FOLDER_EXISTED"), Message())
        Act("\", "act=newfolder", "newfolder=a:b")
        Assert.Equal(Text("INVALID_FOLDER_NAME"), Message())
        ' "b" clashes with the existing b.txt, so ".txt" is added before the existence check.
        Act("\", "act=newfile", "newfolder=b")
        Assert.Equal(Text("FILE_EXISTED"), Message())
        Act("\", "act=newfile", "newfolder=x<y")
        Assert.Equal(Text("INVALID_FILE_NAME"), Message())
        Act("\a", "act=rnfile", "oldfile=note.txt", "newfile=c|d.txt")
        Assert.Equal(Text("INVALID_FILE_NAME"), Message())
        Place("a/other.txt", "")
        Act("\a", "act=rnfile", "oldfile=other.txt", "newfile=note.txt")
        ' A rename clash appends the taken name in parentheses.
        Assert.Equal(Text("FILE_EXISTED") & "(note.txt)", Message())
        IO.Directory.CreateDirectory(IO.Path.Combine(Files, "c"))
        Act("\", "act=rnfolder", "oldfolder=c", "newfolder=a")
        Assert.Equal(Text("FOLDER_EXISTED") & "(a)", Message())
        ' Both files are still in a, so no refused rename changed anything.
        Assert.Equal(2, IO.Directory.GetFiles(IO.Path.Combine(Files, "a")).Length)
    End Sub

    <Fact>
    Public Sub FilesAndFoldersAreCopiedAndMovedIntoTheFolderChosenInTheBrowser()
        SignIn(1048576)
        Place("one.txt", "1")
        Place("two.txt", "2")
        Place("box/in.txt", "3")
        IO.Directory.CreateDirectory(IO.Path.Combine(Files, "target"))
        b.Get(Disk & "Disk_Folder_Browser.aspx")
        ' The folder browser puts each path in a selectPath script string with backslashes
        ' doubled; undoubling the captured "\\target" gives "\target".
        Dim target As String = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "selectPath\('(\\\\target)'\)").Groups(1).Value.Replace("\\", "\")
        Assert.Equal("\target", target)
        ' One post may name files and folders together; copy keeps the sources, move removes them.
        Act("\", "act=copy", "targetpath=" & target, "file=one.txt", "folder=box")
        Act("\", "act=move", "targetpath=" & target, "file=two.txt")
        Assert.True(IO.File.Exists(IO.Path.Combine(Files, "one.txt")))
        Assert.True(IO.File.Exists(IO.Path.Combine(Files, "box", "in.txt")))
        Assert.False(IO.File.Exists(IO.Path.Combine(Files, "two.txt")))
        Assert.Equal("1", IO.File.ReadAllText(IO.Path.Combine(Files, "target", "one.txt")))
        Assert.Equal("2", IO.File.ReadAllText(IO.Path.Combine(Files, "target", "two.txt")))
        Assert.Equal("3", IO.File.ReadAllText(IO.Path.Combine(Files, "target", "box", "in.txt")))
        IO.Directory.CreateDirectory(IO.Path.Combine(Files, "Ann's"))
        b.Get(Disk & "Disk_Folder_Browser.aspx")
        ' The capture allows backslash escapes, so a folder name with an apostrophe arrives
        ' escaped, and Regex.Unescape restores the plain path.
        Dim chosen As Match = Regex.Match(Web.HttpUtility.HtmlDecode(b.Html), "selectPath\('((?:[^'\\]|\\.)*Ann(?:[^'\\]|\\.)*)'\)")
        Assert.Equal("\Ann's", Regex.Unescape(chosen.Groups(1).Value))
    End Sub

    <Fact>
    Public Sub CopyOrMoveToAMissingFolderOntoAnExistingNameOrIntoItselfIsRefused()
        SignIn(1048576)
        Place("one.txt", "1")
        Place("target/one.txt", "old")
        ' Refused in turn: a missing target, a file already there, and a folder moved or copied
        ' into itself or into its own subfolder.
        Act("\", "act=move", "targetpath=\nowhere", "file=one.txt")
        Assert.Equal(Text("FOLDER_NOT_EXISTED"), Message())
        Act("\", "act=move", "targetpath=\target", "file=one.txt")
        Assert.Equal(Text("FILE_EXISTED"), Message())
        IO.Directory.CreateDirectory(IO.Path.Combine(Files, "target", "inner"))
        Act("\", "act=move", "targetpath=\target\inner", "folder=target")
        Assert.Equal(Text("SOURCE_SAME_AS_DEST") & " (target)", Message().Replace("<br>", ""))
        Act("\", "act=copy", "targetpath=\target", "folder=target")
        Assert.Equal(Text("SOURCE_SAME_AS_DEST") & " (target)", Message().Replace("<br>", ""))
        ' The target file kept its old text and the source stayed, so no refused step overwrote or
        ' removed anything.
        Assert.Equal("old", IO.File.ReadAllText(IO.Path.Combine(Files, "target", "one.txt")))
        Assert.True(IO.File.Exists(IO.Path.Combine(Files, "one.txt")))
    End Sub

    <Fact>
    Public Sub UpToFiveFilesAreUploadedAndAFileIsDownloaded()
        SignIn(1048576)
        IO.Directory.CreateDirectory(IO.Path.Combine(Files, "in"))
        ' Inputs 2 and 4 stay empty; the hint has one "<BR>"-ended entry per input, with a file
        ' name only for the filled ones.
        Dim hint As String = Upload("\in", "a.txt=first", "", "b.csv=x,y", "", "c.txt=third")
        Assert.Equal(String.Format(Text("UPLOAD_OK"), 1, "a.txt") & "<BR>" & String.Format(Text("UPLOAD_NULL"), 2) & "<BR>" & _
            String.Format(Text("UPLOAD_OK"), 3, "b.csv") & "<BR>" & String.Format(Text("UPLOAD_NULL"), 4) & "<BR>" & _
            String.Format(Text("UPLOAD_OK"), 5, "c.txt") & "<BR>", hint)
        Assert.Equal("x,y", IO.File.ReadAllText(IO.Path.Combine(Files, "in", "b.csv")))
        ' Upload leads back to its folder with a trailing "\"; the list names the folder without it.
        Assert.Contains("<span id=""lblCurPath"">\in</span>", b.Get(Disk & "disk_main.aspx?path=" & Enc("\in\")))
        Assert.Equal("first", b.Get(Disk & "Disk_Down.aspx?file=" & Enc("\in\a.txt")))
        Assert.Equal("application/octet-stream", b.ContentType)
        ' The "&" must pass the query string as %26, show HTML-encoded on the page, and still lead
        ' the upload into the right folder.
        IO.Directory.CreateDirectory(IO.Path.Combine(Files, "R&D"))
        Assert.Contains("<span id=""lblCurPath"">\R&amp;D</span>", b.Get(Disk & "disk_upload.aspx?path=" & Enc("\R&D")))
        Upload("\R&D", "plan.txt=p")
        Assert.Equal("p", IO.File.ReadAllText(IO.Path.Combine(Files, "R&D", "plan.txt")))
    End Sub

    <Fact>
    Public Sub ATextFileIsEditedAndSaved()
        SignIn(1048576)
        Place("notes/today.txt", "old text")
        b.Get(Disk & "disk_FileEdit.aspx?file=" & Enc("\notes\today.txt"))
        ' Line breaks are dropped because the text area may start with one.
        Assert.Contains(">old text</textarea>", b.Html.Replace(vbLf, "").Replace(vbCr, ""))
        ' Markup typed into the editor is saved as it stands.
        b.Submit("txtFile=new <b>text</b>", "Button1=Save")
        Assert.Equal(Text("SAVE_OK"), Message())
        Assert.Equal("new <b>text</b>", IO.File.ReadAllText(IO.Path.Combine(Files, "notes", "today.txt")))
        Place("notes/pic.jpg", "")
        b.Get(Disk & "disk_FileEdit.aspx?file=" & Enc("\notes\pic.jpg"))
        ' The refusal names the extension of the file that cannot be edited.
        Assert.Equal(String.Format(Text("CAN_NOT_EDIT_FILE"), ".jpg"), Message())
    End Sub

    ''' <summary>Shares a file from the file list; returns the address of compose that the send page hands over to.</summary>
    Private Function Share(ByVal File As String) As String
        b.Get(Disk & "Disk_Down.aspx?act=share&file=" & Enc(File))
        ' The share request goes through redirects; the last one recorded is the compose address.
        Return b.Redirects.Last()
    End Function

    <Fact>
    Public Sub ASharedFileIsSentByMailAndItsLinkDownloadsItWithoutSignIn()
        SignIn(1048576)
        Place("pub/report.txt", "shared text")
        Dim compose As String = Share("\pub\report.txt")
        Assert.Contains("/mailbox/compose.aspx?act=new&useHtmlTag=on&headersubject=", compose)
        ' ParseQueryString decodes the message parameter into the HTML body that holds the share
        ' link.
        Dim body As String = Web.HttpUtility.ParseQueryString(New Uri(compose).Query)("message")
        Dim link As String = Regex.Match(body, "<a href=""([^""]*)"">").Groups(1).Value
        Assert.StartsWith(Browser.Site & "/mailbox/disk/disk_share_down.aspx?id=", link)
        Assert.Contains("report.txt", body)
        ' The page reached after the redirects shows the same link, HTML-encoded.
        Assert.Contains(Web.HttpUtility.HtmlEncode(link), b.Html)
        ' A new Browser has no session, so the link works without sign-in.
        Assert.Equal("shared text", New Browser().Get(link))
    End Sub

    <Fact>
    Public Sub ASharedFileIsListedAndItsShareDeleted()
        SignIn(1048576)
        Place("pub/report.txt", "shared text")
        Dim link As String = Regex.Match(Web.HttpUtility.ParseQueryString(New Uri(Share("\pub\report.txt")).Query)("message"), "<a href=""([^""]*)"">").Groups(1).Value
        b.Get(Disk & "disk_share.aspx")
        ' The lazy ".*?" takes the first del('...') after this file's link; its argument is the
        ' share id.
        Dim id As String = Regex.Match(b.Html, "<a href=disk_main.aspx\?path=" & Enc("\pub") & ">\\pub\\report.txt</a>.*?del\('([^']*)'\)").Groups(1).Value
        Assert.NotEqual("", id)
        ' Posting the id deletes the share; afterwards the saved link sends a sessionless browser
        ' to the error page.
        b.Submit("guid=" & id)
        Assert.DoesNotContain("report.txt", b.Html)
        Assert.Contains("id=""_delConfirm""", b.Html)
        Dim other As New Browser
        other.Get(link)
        Assert.Contains("/error.aspx", other.Url)
    End Sub

    <Fact>
    Public Sub ExpiredAndBrokenShareLinksSaySo()
        SignIn(1048576)
        Place("old.txt", "old")
        ' The stored path has a doubled backslash, and the database steps below select the row by
        ' that same form.
        Dim link As String = Regex.Match(Web.HttpUtility.ParseQueryString(New Uri(Share("\\old.txt")).Query)("message"), "<a href=""([^""]*)"">").Groups(1).Value
        ' A creation date eight days back counts as expired: opening the link leads to the error
        ' page and removes the row.
        Db.Run("update tblShareFile set createdate=@p0 where filepath=@p1", Now.AddDays(-8), "\\old.txt")
        Dim other As New Browser
        other.Get(link)
        Assert.Contains("/error.aspx", other.Url)
        Assert.Equal(0, CInt(Db.Run("select count(*) from tblShareFile where filepath=@p0", "\\old.txt")))
        ' An id with an extra digit matches no share and reveals no file text.
        other.Get(link & "0")
        Assert.Contains("/error.aspx", other.Url)
        Assert.DoesNotContain("old", other.Html)
    End Sub

    <Fact>
    Public Sub PathsStayInsideTheDisk()
        SignIn(1048576)
        ' A file just outside the disk lets the steps below check that no page reaches it.
        Place("../secret.txt", "secret")
        Place("docs/a.txt", "a")
        ' Trailing, doubled and forward separators all name the same folder.
        For Each form As String In {"docs\", "\\docs", "/docs"}
            Assert.Contains("value=""a.txt""", b.Get(Disk & "disk_main.aspx?path=" & Enc(form)))
        Next
        ' Paths with ".." are refused, or reveal nothing, when listed, downloaded, edited, copied
        ' to or uploaded into.
        b.Get(Disk & "disk_main.aspx?path=" & Enc("\.."))
        Assert.Equal(Text("INVALID_FOLDER_NAME"), Message())
        b.Get(Disk & "Disk_Down.aspx?file=" & Enc("\..\secret.txt"))
        Assert.DoesNotContain("secret", b.Html)
        b.Get(Disk & "disk_FileEdit.aspx?file=" & Enc("\docs\..\..\secret.txt"))
        Assert.DoesNotContain("secret", b.Html)
        Act("\docs", "act=copy", "targetpath=\..", "file=a.txt")
        Assert.Equal(Text("INVALID_FOLDER_NAME"), Message())
        b.Get(Disk & "disk_upload.aspx?path=" & Enc("\.."))
        Assert.Equal(Text("INVALID_FOLDER_NAME"), Message())
    End Sub

    <Fact>
    Public Sub UploadAndCopyStopAtTheQuota()
        ' The quota is 1000 bytes, and the two 300-byte files use 600 of it.
        SignIn(1000)
        Place("a.txt", New String("a"c, 300))
        Place("b.txt", New String("b"c, 300))
        IO.Directory.CreateDirectory(IO.Path.Combine(Files, "t"))
        ' a.txt brings use to 900; b.txt would make 1200, so only a.txt is copied and NO_SPACE
        ' shows.
        Act("\", "act=copy", "targetpath=\t", "file=a.txt,b.txt")
        Assert.Equal("<br>" & Text("NO_SPACE"), Message())
        Assert.Equal({"a.txt"}, IO.Directory.GetFiles(IO.Path.Combine(Files, "t")).Select(Function(f) IO.Path.GetFileName(f)))
        ' c.txt brings use to exactly 1000 and passes; d.txt's one byte would make 1001, so it is
        ' refused and not kept.
        Dim hint As String = Upload("\t", "c.txt=" & New String("c"c, 100), "d.txt=" & New String("d"c, 1))
        Assert.StartsWith(String.Format(Text("UPLOAD_OK"), 1, "c.txt") & "<BR>" & String.Format(Text("UPLOAD_FAILED"), 2, "d.txt"), hint)
        Assert.False(IO.File.Exists(IO.Path.Combine(Files, "t", "d.txt")))
    End Sub

    <Fact>
    Public Sub WithoutQuotaThereIsNoDiskAndMinusOneIsUnlimited()
        SignIn(0)
        b.Get(Disk & "disk_main.aspx")
        Assert.Equal(Text("NO_NET_DISK"), Message())
        ' A new Browser drops the first session, and the next SignIn also resets Files.
        b = New Browser
        SignIn(-1)
        b.Get(Disk & "disk_folder.aspx")
        ' Quota -1 shows use against the no-limit label, and a 5000-byte upload passes.
        Assert.Contains(": 0 / " & Text("NO_LIMIT") & "<", b.Html)
        Assert.StartsWith(String.Format(Text("UPLOAD_OK"), 1, "big.txt"), Upload("\", "big.txt=" & New String("x"c, 5000)))
    End Sub
End Class
