''' <summary>The personal address book: its list, CSV import and export, and the contact groups.</summary>
Public Class AddressBookTests
    ''' <summary>Posts the import form of Address_Guide.aspx as multipart data with the given CSV; returns the page reached.</summary>
    Private Shared Function Import(ByVal b As Browser, ByVal Csv As String, ByVal Overwrite As Boolean) As String
        b.Get("/mailbox/Address_Guide.aspx")
        ' The boundary is a fresh GUID, so it is unlikely to occur inside the CSV text and split
        ' the body in the wrong place.
        Dim boundary As String = "----" & Guid.NewGuid().ToString("N")
        Dim body As New Text.StringBuilder
        Dim fields As New List(Of String())
        ' Copies each hidden input of the guide page into the post. The pattern needs name written
        ' before value. Values are HTML-decoded because the multipart body carries them raw.
        For Each m As Match In Regex.Matches(b.Html, "<input type=""hidden"" name=""([^""]*)""[^>]*value=""([^""]*)""")
            fields.Add({m.Groups(1).Value, Web.HttpUtility.HtmlDecode(m.Groups(2).Value)})
        Next
        ' chkOverwrite is added only when Overwrite is set, so a false value posts the box
        ' unticked, as a browser does.
        fields.Add({"btnImport", "Import"})
        If Overwrite Then fields.Add({"chkOverwrite", "on"})
        For Each f As String() In fields
            body.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & f(0) & """" & vbCrLf & vbCrLf & f(1) & vbCrLf)
        Next
        ' The file part goes last, and the closing boundary gets the trailing "--" that ends the
        ' multipart body.
        body.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""file1""; filename=""book.csv""" & vbCrLf & "Content-Type: text/csv" & vbCrLf & vbCrLf & Csv & vbCrLf & "--" & boundary & "--" & vbCrLf)
        Dim req As HttpWebRequest = WebRequest.Create(b.Url)
        req.CookieContainer = b.Cookies
        ' Redirects are not followed here, so the Location header can be fetched through b
        ' instead. That leaves b.Html and b.Url on the page reached, which is what callers then
        ' read.
        req.AllowAutoRedirect = False
        req.Method = "POST"
        req.ContentType = "multipart/form-data; boundary=" & boundary
        Dim data() As Byte = Text.Encoding.UTF8.GetBytes(body.ToString())
        req.GetRequestStream().Write(data, 0, data.Length)
        Using res As HttpWebResponse = req.GetResponse()
            ' Location may be relative, so it is resolved against the URL that was posted to
            ' before b fetches it.
            Return b.Get(New Uri(New Uri(b.Url), res.Headers("Location")).ToString())
        End Using
    End Function

    ''' <summary>The rows of the address book page, each as its cells joined by "|".</summary>
    Private Shared Function Rows(ByVal b As Browser) As String()
        Dim html As String = b.Get("/mailbox/Address.aspx")
        Return Regex.Matches(html, "<tr>((<td>[^<]*</td>)+)</tr>").Cast(Of Match).Skip(1).Select(Function(m) Web.HttpUtility.HtmlDecode(m.Groups(1).Value.Replace("</td><td>", "|").Replace("<td>", "").Replace("</td>", ""))).ToArray()
    End Function

    <Fact>
    Public Sub ImportedContactsAreListedOverwrittenOrAddedAndExported()
        Dim email As String = Nothing
        Dim b As Browser = MailboxSettingsTests.NewUser(email)
        ' The header has eight columns. Bob's remark uses doubled quotes inside a quoted field, so
        ' it imports as: says "hi". Carol's row is unquoted, and its empty fields become empty
        ' cells.
        Dim csv As String = """Name"",""Email"",""Mobile"",""Office_Tel"",""Home_Tel"",""MSN"",""QQ"",""Remark""" & vbCrLf & _
            """Bob"",""bob@example.org"",""555"",,,,,""says """"hi""""""" & vbCrLf & "Carol,carol@example.org,,,,,,boss"
        Import(b, csv, False)
        Assert.Equal(Browser.Text("English", "IMPORT_OK"), SignInTests.Message(b.Html))
        Assert.Equal({"Bob|bob@example.org|555|||||says ""hi""", "Carol|carol@example.org||||||boss"}, Rows(b))
        ' With overwrite, the same two contacts are replaced, not added: Bob's mobile goes from
        ' 555 to 777 and there are still two rows.
        Import(b, csv.Replace("555", "777"), True)
        Assert.Equal({"Bob|bob@example.org|777|||||says ""hi""", "Carol|carol@example.org||||||boss"}, Rows(b))
        Import(b, csv, False)
        ' Without overwrite, the same two contacts are added again, so the book holds 2 + 2 = 4
        ' rows.
        Assert.Equal(4, Rows(b).Length)

        ' The export, imported into another mailbox, gives the same book.
        b.Get("/mailbox/Address_Guide.aspx")
        ' The guide page is loaded first so the export button is posted from its own form. The
        ' reply is read as the file text.
        Dim exported As String = b.Submit("btnExport=Export")
        Assert.Equal("application/octet-stream", b.ContentType)
        Assert.StartsWith("""Name"",""Email"",", exported)
        Dim other As String = Nothing
        Dim b2 As Browser = MailboxSettingsTests.NewUser(other)
        ' A fresh mailbox imports the exported text. Equal rows show that export and import keep
        ' every field, including the quotes in Bob's remark.
        Import(b2, exported, False)
        Assert.Equal(Rows(b), Rows(b2))
    End Sub

    Private Shared Function Groups(ByVal Html As String) As String()
        ' Only options with a numeric value are taken, and their names are returned in page order.
        Return Regex.Matches(Html, "<option[^>]*value=""(\d+)"">([^<]*)</option>").Cast(Of Match).Select(Function(m) m.Groups(2).Value).ToArray()
    End Function

    <Fact>
    Public Sub GroupsAreAddedRenamedAndDeleted()
        Dim email As String = Nothing
        Dim b As Browser = MailboxSettingsTests.NewUser(email)
        b.Get("/mailbox/Address_group.aspx")
        b.Submit("txtGroupName1=Friends", "btnNew=Add")
        b.Submit("txtGroupName1=Work", "btnNew=Add")
        Assert.Equal({"Friends", "Work"}, Groups(b.Html))
        ' Adding a name that already exists is refused with GROUP_NAME_EXISTED.
        b.Submit("txtGroupName1=Work", "btnNew=Add")
        Assert.Equal(Browser.Text("English", "GROUP_NAME_EXISTED"), SignInTests.Message(b.Html))
        Dim html As String = b.Get("/mailbox/Address_group.aspx")
        ' The group id is the numeric option value shown for Friends. Later posts select the group
        ' by this id.
        Dim id As String = Regex.Match(html, "value=""(\d+)"">Friends<").Groups(1).Value
        ' Posting ListBox1 as the event target selects the group, and the page fills txtGroupName2
        ' with its name.
        b.Submit("__EVENTTARGET=ListBox1", "ListBox1=" & id)
        Assert.Equal("Friends", MailboxSettingsTests.Text(b.Html, "txtGroupName2"))
        ' A rename to an existing group name is refused just as an add is.
        b.Submit("ListBox1=" & id, "txtGroupName2=Work", "btnModify=Modify")
        Assert.Equal(Browser.Text("English", "GROUP_NAME_EXISTED"), SignInTests.Message(b.Html))
        b.Get("/mailbox/Address_group.aspx")
        ' The page is loaded afresh and the group selected again before the allowed rename to
        ' Family.
        b.Submit("__EVENTTARGET=ListBox1", "ListBox1=" & id)
        b.Submit("ListBox1=" & id, "txtGroupName2=Family", "btnModify=Modify")
        Assert.Equal({"Family", "Work"}, Groups(b.Html))
        b.Submit("__EVENTTARGET=ListBox1", "ListBox1=" & id)
        ' Deleting the selected group leaves only Work in the list.
        b.Submit("ListBox1=" & id, "txtGroupName2=Family", "btnDelete=Delete")
        Assert.Equal({"Work"}, Groups(b.Html))
    End Sub
End Class
