''' <summary>The system administrator's pages (admin/), driven through the running site.</summary>
Public Class AdminTests
    ''' <summary>
    ''' SITE_WEB names the site folder whose lang files the conversion test edits. IniFile is the
    ''' config.ini in Mail.BinPath that the config tests rewrite and read back through
    ''' BrisaTo.Config.
    ''' </summary>
    Private Shared ReadOnly WebDir As String = Environment.GetEnvironmentVariable("SITE_WEB")
    Private Shared ReadOnly IniFile As String = IO.Path.Combine(Mail.BinPath, "config.ini")

    Private Shared Function Admin() As Browser
        Dim b As New Browser
        ' The password test restores the admin password to admin afterwards, so this sign-in keeps
        ' working for every test.
        SignInTests.SignIn(b, "admin", "admin", 2)
        Return b
    End Function

    ''' <summary>What a browser posts for the page's text fields, text areas, ticked boxes and chosen options.</summary>
    Private Shared Function Fields(ByVal Html As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        ' attr returns the HTML-decoded value of one attribute. The attribute must follow a space
        ' and be double-quoted, and a missing attribute gives an empty string.
        Dim attr = Function(tag As String, name As String) Web.HttpUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
        ' The pattern lets quoted attribute values contain ">", so a tag ends only at an unquoted
        ' ">".
        For Each m As Match In Regex.Matches(Html, "<input(?:[^>""]|""[^""]*"")*>")
            Dim type As String = attr(m.Value, "type")
            If type = "text" OrElse type = "password" Then d(attr(m.Value, "name")) = attr(m.Value, "value")
            ' Unticked boxes are left out, as a browser leaves them out. A ticked checkbox posts
            ' "on" and a checked radio posts its value. Because entries are keyed by name, only
            ' the checked radio of a group is kept.
            If (type = "checkbox" OrElse type = "radio") AndAlso m.Value.Contains("checked=""checked""") Then d(attr(m.Value, "name")) = If(type = "radio", attr(m.Value, "value"), "on")
        Next
        ' The optional line break after the opening tag is dropped. A text area whose content
        ' holds "<" does not match and is left out.
        For Each m As Match In Regex.Matches(Html, "<textarea name=""([^""]*)""[^>]*>\r?\n?([^<]*)</textarea>")
            d(m.Groups(1).Value) = Web.HttpUtility.HtmlDecode(m.Groups(2).Value)
        Next
        ' The lazy match stops at the first </select>. Only an option written as
        ' selected="selected" before its value counts, and a select with none selected is left
        ' out.
        For Each m As Match In Regex.Matches(Html, "<select name=""([^""]*)""[\s\S]*?</select>")
            Dim sel As Match = Regex.Match(m.Value, "<option selected=""selected"" value=""([^""]*)""")
            If sel.Success Then d(m.Groups(1).Value) = sel.Groups(1).Value
        Next
        Return d
    End Function

    Private Shared Function Post(ByVal b As Browser, ByVal d As Dictionary(Of String, String)) As String
        ' Each entry becomes "name=value" in dictionary order. No encoding is done here.
        Return b.Submit(d.Select(Function(f) f.Key & "=" & f.Value).ToArray())
    End Function

    ''' <summary>Posts the current page's form as it stands, with the given name=value pairs.</summary>
    Private Shared Function Click(ByVal b As Browser, ByVal ParamArray Values() As String) As String
        Dim d As Dictionary(Of String, String) = Fields(b.Html)
        For Each v As String In Values
            ' Each pair is split at its first "=", so values may themselves hold "=". A pair
            ' replaces the page's value for that name or adds a new field.
            d(v.Substring(0, v.IndexOf("="))) = v.Substring(v.IndexOf("=") + 1)
        Next
        Return Post(b, d)
    End Function

    <Fact>
    Public Sub IndexOpensTheFramesAndTheMenuReachesEveryPageAndLogsOut()
        Dim b As Browser = Admin()
        Dim html As String = b.Get("/admin/index.aspx")
        Assert.Contains("<frame name=""left"" src=""left.aspx""", html)
        Assert.Contains("<frame name=""main"" src=""main.aspx""", html)
        Dim links As MatchCollection = Regex.Matches(b.Get("/admin/left.aspx"), "<a [^>]*href=""([^""]*)""")
        ' The menu has twelve links. The loop visits all of them except the log-out link, which
        ' would end the session.
        Assert.Equal(12, links.Count)
        For Each m As Match In links
            If m.Groups(1).Value.Contains("logout") Then Continue For
            b.Get("/admin/" & m.Groups(1).Value)
            Assert.DoesNotContain("/error.aspx", b.Url)
        Next
        ' The last menu link is followed as the log-out. After it, an admin page sends the browser
        ' to error.aspx with a return address of login.aspx.
        b.Get("/admin/" & links(links.Count - 1).Groups(1).Value)
        b.Get("/admin/main.aspx")
        Assert.Contains("/error.aspx", b.Url)
        Assert.Contains("rd=%2flogin.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub GeneralStopsAndStartsTheServicesAndSetsTheirAutoStart()
        Dim b As Browser = Admin()
        ' state reads the SMTP label from b.Html as it stands, so each call sees the page left by
        ' the latest submit.
        Dim state = Function() Regex.Match(b.Html, "<span id=""lblSmtpState"">([^<]*)<").Groups(1).Value
        b.Get("/admin/General.aspx")
        Assert.Equal("Running", state())
        ' The button's caption is its posted value. It reads STOP while the service runs and START
        ' once it is stopped, as the next assertion checks.
        b.Submit("btnSMTP=" & Browser.Text("English", "STOP"))
        Assert.Equal("Stopped", state())
        Assert.Contains("value=""" & Browser.Text("English", "START") & """ id=""btnSMTP""", b.Html)
        b.Submit("btnSMTP=" & Browser.Text("English", "START"))
        Assert.Equal("Running", state())
        ' Posting the optPop3 event without the field is how an unticked box arrives. Fetching
        ' General.aspx again shows the saved setting rather than the posted form.
        b.Submit("__EVENTTARGET=optPop3")
        Assert.DoesNotContain("name=""optPop3"" checked", b.Get("/admin/General.aspx"))
        b.Submit("__EVENTTARGET=optPop3", "optPop3=on")
        Assert.Contains("name=""optPop3"" checked", b.Get("/admin/General.aspx"))
    End Sub

    <Fact>
    Public Sub GeneralRecountsTheUsedSpaceOfEveryUser()
        Dim email As String = Db.NewMailbox("secret1")
        Mail.Send(email, "secret1", email, "Counted")
        ' A wrong used value is stored first, so the recount has to replace it with the sum of the
        ' sizes of the user's mails.
        Db.Run("update tblUser set used=12345 where email=@p0", email)
        Dim b As Browser = Admin()
        b.Get("/admin/General.aspx")
        b.Submit("btnSetUserUsed=x")
        ' The message must end with a positive count in brackets.
        Assert.Matches("^" & Browser.Text("English", "SYN_USER_USED_OK") & " \([1-9][0-9]*\)$", SignInTests.Message(b.Html))
        Assert.Equal(CLng(Db.Run("select sum(m.size) from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0", email)), CLng(Db.Run("select used from tblUser where email=@p0", email)))
    End Sub

    <Fact>
    Public Sub GeneralConvertsTheSimplifiedChineseTextsThatTraditionalPagesThenShow()
        Dim lang As String = IO.Path.Combine(WebDir, "lang")
        Dim gb As String = IO.File.ReadAllText(IO.Path.Combine(lang, "Chinese.txt"))
        Dim big5 As String = IO.File.ReadAllText(IO.Path.Combine(lang, "ChineseBig5.txt"))
        ' The site's language files are edited, so Finally writes both back. It also posts Button2
        ' again, so the pages go back to showing the restored texts.
        Try
            ' The Simplified title gets a longer value so that its converted form can be found in
            ' ChineseBig5.txt after Button1.
            IO.File.WriteAllText(IO.Path.Combine(lang, "Chinese.txt"), gb.Replace("SYS_ADMIN_TITLE=系统管理", "SYS_ADMIN_TITLE=邮件系统管理"))
            Dim b As Browser = Admin()
            b.Get("/admin/General.aspx")
            b.Submit("Button1=x")
            Assert.Equal(Browser.Text("English", "COMPLETE"), SignInTests.Message(b.Html))
            Assert.Contains("SYS_ADMIN_TITLE=郵件系統管理", IO.File.ReadAllText(IO.Path.Combine(lang, "ChineseBig5.txt")))
            b.Get("/admin/General.aspx")
            b.Submit("Button2=x")
            Assert.StartsWith(Browser.Text("English", "COMPLETE") & "(", SignInTests.Message(b.Html))
            ' Switching to language 1 shows the Traditional admin page, which now carries the
            ' converted title.
            b.Get("/changeLang.aspx?lang=1&rd=admin/index.aspx")
            Assert.Contains("郵件系統管理", b.Html)
        Finally
            IO.File.WriteAllText(IO.Path.Combine(lang, "Chinese.txt"), gb)
            IO.File.WriteAllText(IO.Path.Combine(lang, "ChineseBig5.txt"), big5)
            ' A new admin browser is signed in because the b declared in Try is not in scope here.
            Dim b As Browser = Admin()
            b.Get("/admin/General.aspx")
            b.Submit("Button2=x")
        End Try
    End Sub

    <Fact>
    Public Sub ConfigSavesEverySectionAndTheLibraryReadsItBack()
        ' The original text is kept so Finally can write config.ini back even when an assertion
        ' fails.
        Dim original As String = IO.File.ReadAllText(IniFile)
        Try
            Dim b As Browser = Admin()
            Dim d As Dictionary(Of String, String) = Fields(b.Get("/admin/Config.aspx"))
            ' Common_ScanAttach is in the dictionary only when its box is ticked. Removing it
            ' posts the box unticked, which ScanAttach must then read as false.
            Assert.True(d.ContainsKey("Common_ScanAttach"))
            Dim defaultLog As String = d("SMTP_LogPath")
            d.Remove("Common_ScanAttach")
            d("Common_HostName") = "mail.admin.test"
            d("Pop3_Port") = "1110"
            d("SMTP_LogPath") = "admin-logs"
            d("SMTP_WarningMsgSubject") = "Still trying"
            ' A text area value with a line break must come back from the library as the same two
            ' lines.
            d("SMTP_ReturnTemplet") = "Line one" & vbCrLf & "Line two"
            d("SMTP_RblHost") = "rbl1.test,rbl2.test"
            d("SMTP_EnableRBL") = "on"
            d("Smtp_SecondDelay") = "11"
            d("Button1") = "x"
            Post(b, d)
            Assert.Equal(Browser.Text("English", "SAVE_OK"), SignInTests.Message(b.Html))
            ' The settings are read from the file by BrisaTo.Config.SMTP. This checks what the
            ' page saved, not what it shows.
            Dim smtp As New BrisaTo.Config.SMTP(IniFile)
            Assert.Equal("mail.admin.test", smtp.HostName)
            Assert.False(smtp.ScanAttach)
            Assert.Equal("admin-logs", smtp.LogPath)
            Assert.Equal("Still trying", smtp.WarningSubject)
            Assert.Equal("Line one" & vbCrLf & "Line two", smtp.ReturnTemplet)
            Assert.Equal({"rbl1.test", "rbl2.test"}, smtp.RBLHosts)
            Assert.True(smtp.EnableRBL)
            Assert.Equal(11, smtp.DeliveryInterval.Second)
            ' The port was posted exactly as the page showed it, so an untouched field must keep
            ' its value.
            Assert.Equal(Mail.Port, smtp.Port)
            Assert.Equal(1110, New BrisaTo.Config.POP3(IniFile).Port)
            ' The page is read again to show it displays the saved values, including the unticked
            ' box.
            d = Fields(b.Get("/admin/Config.aspx"))
            Assert.Equal("rbl1.test,rbl2.test", d("SMTP_RblHost"))
            Assert.Equal("11", d("Smtp_SecondDelay"))
            Assert.False(d.ContainsKey("Common_ScanAttach"))
            ' Cancel, posted back as a browser without its script does, keeps the saved values.
            d("Common_HostName") = "cancelled.admin.test" : d("Button2") = "x"
            Post(b, d)
            Assert.Equal("mail.admin.test", New BrisaTo.Config.SMTP(IniFile).HostName)
            ' A log path set back to the default folder is saved as well.
            d.Remove("Button2") : d("SMTP_LogPath") = defaultLog : d("Button1") = "x"
            Post(b, d)
            Assert.DoesNotContain("admin-logs", IO.File.ReadAllText(IniFile))
        Finally
            IO.File.WriteAllText(IniFile, original)
        End Try
    End Sub

    <Fact>
    Public Sub ConfigWithNoIniFileOpensAndSavesANewFile()
        Dim original As String = IO.File.ReadAllText(IniFile)
        Try
            Dim b As Browser = Admin()
            ' The form is read while config.ini still exists, so the post after the deletion
            ' carries a full set of fields.
            Dim d As Dictionary(Of String, String) = Fields(b.Get("/admin/Config.aspx"))
            IO.File.Delete(IniFile)
            ' With no file, the page no longer shows the current port.
            Assert.DoesNotContain("value=""" & Mail.Port & """", b.Get("/admin/Config.aspx"))
            d("Button1") = "x"
            Post(b, d)
            Assert.Equal(Browser.Text("English", "SAVE_OK"), SignInTests.Message(b.Html))
            ' Saving writes a new config.ini that holds the posted port.
            Assert.Equal(Mail.Port, New BrisaTo.Config.SMTP(IniFile).Port)
        Finally
            IO.File.WriteAllText(IniFile, original)
        End Try
    End Sub

    <Fact>
    Public Sub IniFileKeepsEveryKeyTheConfigPageWritesForTheLibrary()
        ' The file is written under upper-case section and key names.
        Dim file As String = IO.Path.GetTempFileName()
        Dim ini As New BrisaTo.Profile.INIFile(file)
        ini.SetValue("Common", "ScanAttachment", False)
        ini.SetValue("SMTP", "WarningSubject", "Late")
        ' A VB string has no escapes, so the value holds a literal backslash-r backslash-n. The
        ' library turns it into a line break, as the later assertion shows.
        ini.SetValue("SMTP", "WarningTemplet", "a\r\nb")
        ini.SetValue("SMTP", "RBLHost", "x.test,y.test")
        ini.SetValue("DELIVERY", "Second", "12")
        ini.SaveFile()
        ini = New BrisaTo.Profile.INIFile(file)
        ' A second INIFile writes the section and key in lower case.
        ini.SetValue("delivery", "third", "21")
        ini.SaveFile()
        Dim smtp As New BrisaTo.Config.SMTP(file)
        Assert.False(smtp.ScanAttach)
        Assert.Equal("Late", smtp.WarningSubject)
        Assert.Equal("a" & vbCrLf & "b", smtp.WarningTemplet)
        Assert.Equal({"x.test", "y.test"}, smtp.RBLHosts)
        Assert.Equal(12, smtp.DeliveryInterval.Second)
        Assert.Equal(21, smtp.DeliveryInterval.Third)
        ' Exactly one third= line must remain, so the lower-case write updated the existing key
        ' instead of adding another.
        Assert.Single(IO.File.ReadAllLines(file), Function(l) l.ToLower().StartsWith("third="))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub PasswordChangesOnlyWithTheOldOneAndThenSignsIn()
        Dim b As Browser = Admin()
        Try
            b.Get("/admin/Password.aspx")
            ' A wrong old password is refused. The page is loaded afresh before the second
            ' attempt.
            b.Submit("txtOldPass=wrong", "txtNewPass1=secret9", "txtNewPass2=secret9", "Button1=x")
            Assert.Equal(Browser.Text("English", "OLD_PASSWORD_ERR"), SignInTests.Message(b.Html))
            b.Get("/admin/Password.aspx")
            b.Submit("txtOldPass=admin", "txtNewPass1=secret9", "txtNewPass2=secret9", "Button1=x")
            Assert.Equal(Browser.Text("English", "MODIFY_PASSWORD_OK"), SignInTests.Message(b.Html))
            SignInTests.SignIn(b, "admin", "secret9", 2)
            Assert.EndsWith("/admin/index.aspx", b.Url)
        Finally
            ' The stored admin password is reset to admin in its encrypted form, so Admin() works
            ' in later tests even if this one fails.
            Db.Run("update tblConfig set FieldValue=@p0 where FieldName='admin_password'", BrisaTo.DES.Encrypt("admin", "CHANGEME", ""))
        End Try
    End Sub

    <Fact>
    Public Sub DomainIsAddedAndEditedAndItsAdministratorSignsIn()
        ' A random name keeps this domain apart from those of earlier runs.
        Dim name As String = "n" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".test"
        Dim b As Browser = Admin()
        Dim d As Dictionary(Of String, String) = Fields(b.Get("/admin/domain_edit.aspx"))
        ' A size of 5 is stored as 5 * 1024 * 1024 = 5242880 in tblDomain.
        d("txtDomain") = name : d("txtPass") = "secret1" : d("txtSize") = "5" : d("txtUserCount") = "10" : d("chkRegEnable") = "on" : d("Button1") = "x"
        Post(b, d)
        Assert.Equal(Browser.Text("English", "CREATE_DOMAIN_OK"), SignInTests.Message(b.Html))
        Assert.Equal(5L * 1024 * 1024, CLng(Db.Run("select size from tblDomain where domain=@p0", name)))
        Assert.Equal(True, Db.Run("select reg_enable from tblDomain where domain=@p0", name))
        ' Creating a domain also creates its folder under mailbox in Mail.BinPath.
        Assert.True(IO.Directory.Exists(IO.Path.Combine(Mail.BinPath, "mailbox", name)))
        d = Fields(b.Get("/admin/domain_edit.aspx?domain=" & name))
        ' The stored password is shown as <Encrypted>. Posting that value back keeps the password,
        ' which the sign-in with secret1 later proves.
        Assert.Equal("<Encrypted>", d("txtPass"))
        d("txtSize") = "7" : d("Button1") = "x"
        Post(b, d)
        Assert.Equal(Browser.Text("English", "EDIT_DOMAIN_OK"), SignInTests.Message(b.Html))
        ' The edit to 7 is stored as 7 * 1024 * 1024 = 7340032.
        Assert.Equal(7L * 1024 * 1024, CLng(Db.Run("select size from tblDomain where domain=@p0", name)))
        SignInTests.SignIn(b, name, "secret1", 1)
        Assert.EndsWith("/domain/index.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub DomainListPagesSearchesAndExportsEveryDomain()
        Dim token As String = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The loop inserts 26 domains, l10 to l35, and one p domain is added below. The token
        ' keeps them apart from other rows.
        For i As Integer = 10 To 35
            Db.Run("insert into tblDomain ([domain], pass) values (@p0, 'x')", "l" & i & token & ".test")
        Next
        Db.Run("insert into tblDomain ([domain], pass, com_name) values (@p0, 'x', @p1)", "p" & token & ".test", "Post Office " & token)
        Dim total As Integer = CInt(Db.Run("select count(*) from tblDomain"))
        Dim names = Function(Html As String) Regex.Matches(Html, "<a href=""domain_edit.aspx\?domain=([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        Dim b As Browser = Admin()
        Assert.Equal(25, names(b.Get("/admin/domain_list.aspx")).Length)
        ' The list shows 25 domains per page, and the page count rounds up. For example, 60
        ' domains give (60 + 24) \ 25 = 3 pages.
        Assert.Contains("of " & total & ", page 1 of " & ((total + 24) \ 25), b.Html)
        Assert.Contains("domain_del.aspx?domain=" & names(b.Html)(0) & """ onclick=""return delDomain();""", b.Html)
        ' The next page must not contain the first domain of page 1.
        Assert.DoesNotContain(names(b.Html)(0), names(Click(b, "__EVENTTARGET=DataGrid1$LBtnNext")))
        Dim csv() As String = Click(b, "DataGrid1$Button1=Excel").Trim().Split({vbCrLf}, StringSplitOptions.None)
        ' The Excel export holds a header line plus every domain, not just the page shown.
        Assert.Equal(total + 1, csv.Length)
        Assert.Single(csv, Function(l) l.StartsWith("l35" & token & ".test,"))
        b.Get("/admin/domain_list.aspx")
        Click(b, "Button1=x")
        ' Results are ordered by domain, so the first page holds the 25 names l10 to l34 in order.
        ' l35 and anything else that matches sort after them.
        Assert.Equal(Enumerable.Range(10, 25).Select(Function(i) "l" & i & token & ".test").ToArray(), names(Click(b, "v_domain=" & token, "R_domain=7", "cboOrder=domain", "btnFind=x")))
        Click(b, "Button1=x")
        ' The company-name search finds only the p domain.
        Assert.Equal({"p" & token & ".test"}, names(Click(b, "v_com_name=Post Office " & token, "R_com_name=0", "cboOrder=domain", "btnFind=x")))
    End Sub

    <Fact>
    Public Sub DomainIsDeletedWithItsUsersAliasesRulesAndFolder()
        Dim email As String = Db.NewMailbox("secret1")
        Dim domain As String = email.Substring(4)
        ' A mail, an alias and a rule are attached so that the delete has to remove each of them.
        Mail.Send(email, "secret1", email, "Kept until the domain goes")
        Db.Run("insert into tblDomainCName ([domain], CName) values (@p0, @p1)", domain, "alias-" & domain)
        Db.Run("insert into tblDomainRule (name, [domain]) values ('r', @p0)", domain)
        Dim folder As String = IO.Path.Combine(Mail.BinPath, "mailbox", domain)
        Assert.True(IO.Directory.Exists(folder))
        Dim b As Browser = Admin()
        b.Get("/admin/domain_edit.aspx?domain=" & domain)
        Click(b, "btnDelete=x")
        ' The delete button reaches domain_del.aspx through a redirect.
        Assert.Contains("/admin/domain_del.aspx?domain=" & domain, b.Redirects(0))
        Assert.Equal(Browser.Text("English", "DELETE_OK"), SignInTests.Message(b.Html))
        For Each table As String In {"tblDomain", "tblUser", "tblDomainCName", "tblDomainRule"}
            ' No row for the domain may remain in any of the four tables.
            Assert.Equal(0, CInt(Db.Run("select count(*) from " & table & " where [domain]=@p0", domain)))
        Next
        Assert.Empty(Mail.Mails(email))
        Assert.False(IO.Directory.Exists(folder))
    End Sub

    <Fact>
    Public Sub DomainAliasesAreAddedAndSaved()
        Dim domain As String = Db.NewDomain("x")
        Dim b As Browser = Admin()
        b.Get("/admin/domain_Share.aspx?domain=" & domain)
        ' Two aliases are added to the list before Button2 saves them, and the table then holds
        ' exactly those two.
        b.Submit("txtCName=www." & domain, "Button1=x")
        b.Submit("txtCName=mail." & domain, "Button1=x")
        Assert.Contains(">www." & domain & "</option>", b.Html)
        b.Submit("Button2=x")
        Assert.Equal(Browser.Text("English", "SAVE_OK"), SignInTests.Message(b.Html))
        Assert.Equal(2, CInt(Db.Run("select count(*) from tblDomainCName where [domain]=@p0", domain)))
        b.Get("/admin/domain_share.aspx?domain=" & domain)
        Assert.Contains(">mail." & domain & "</option>", b.Html)
    End Sub

    <Fact>
    Public Sub AdministeringADomainOpensItsFrames()
        Dim domain As String = Db.NewDomain("x")
        Dim b As Browser = Admin()
        ' A user is inserted directly so the domain's user list has a row to show.
        Db.Run("insert into tblUser ([user], [domain], pass, [path]) values ('bob', @p0, 'x', '')", domain)
        b.Get("/admin/domain_admin.aspx?domain=" & domain)
        ' The administrator lands in the domain's own frames. Its top frame names the domain in
        ' brackets.
        Assert.EndsWith("/domain/index.aspx", b.Url)
        Assert.Contains("<frame name=""top"" src=""top.aspx""", b.Html)
        Assert.Contains("(" & domain & ")", b.Get("/domain/top.aspx"))
        Assert.Contains("User_edit.aspx?user=bob""", b.Get("/domain/User_List.aspx"))
    End Sub

    ''' <summary>Lists the rule names of the filter list page in their order.</summary>
    Private Shared Function Rules(ByVal b As Browser, ByVal Inbound As Integer) As String()
        b.Get("/admin/filter.aspx?inbound=" & Inbound)
        ' The rule name is the first cell of each row of the list.
        Return Regex.Matches(b.Html, "<tr><td>([^<]*)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>Creates a rule in the given editor whose subject condition includes Token, with the given action fields.</summary>
    Private Shared Function NewRule(ByVal b As Browser, ByVal Editor As String, ByVal Name As String, ByVal Token As String, ByVal ParamArray Action() As String) As Long
        ' The editor's form is read as shown, and the subject condition is set to contain Token.
        ' Action pairs are split at the first "=" as in Click.
        Dim d As Dictionary(Of String, String) = Fields(b.Get("/admin/" & Editor))
        d("txtRuleName") = Name : d("chkSubjectEnabled") = "on" : d("cboSubjectRel") = "0" : d("txtSubjectValue") = Token : d("Button1") = "x"
        For Each a As String In Action
            d(a.Substring(0, a.IndexOf("="))) = a.Substring(a.IndexOf("=") + 1)
        Next
        Post(b, d)
        ' The id is looked up by rule name, so each name must be unique. The token ensures that.
        Return CLng(Db.Run("select id from tblSysRule where name=@p0", Name))
    End Function

    <Fact>
    Public Sub InboundSystemFiltersAreCreatedOrderedEditedDeletedAndObeyed()
        Dim token As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim b As Browser = Admin()
        b.Get("/admin/filter.aspx?inbound=1")
        ' New on the inbound list opens Filter_edit.aspx. On the outbound list it opens
        ' Filter_edit2.aspx?inbound=0.
        Click(b, "btnNew=x")
        Assert.EndsWith("/admin/Filter_edit.aspx", b.Url)
        Dim first As Long = NewRule(b, "Filter_edit.aspx", "refuse-" & token, "refuse-" & token, "chkRefuse=on")
        Assert.Contains("/admin/filter.aspx?inbound=1", b.Url)
        ' An outbound rule between the two shares the order numbers but not the inbound order.
        Dim between As Long = NewRule(b, "Filter_edit2.aspx?inbound=0", "between-" & token, "between-" & token, "act=chkBounce")
        ' The second rule's subject value is upper case and has chkSubjectMatch ticked, and its
        ' matches go to folder -4.
        Dim second As Long = NewRule(b, "Filter_edit.aspx", "trash-" & token, "TRASH-" & token, "chkSavetoEnabled=on", "cboSaveToFolder=-4", "chkSubjectMatch=on")
        Assert.Equal({"refuse-" & token, "trash-" & token}, Rules(b, 1).Where(Function(r) r.EndsWith(token)).ToArray())
        Assert.DoesNotContain("refuse-" & token, Rules(b, 0))

        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Mail.Send(sender, "secret1", rcpt, "REFUSE-" & token)
        Mail.Send(sender, "secret1", rcpt, "trash-" & token)
        Mail.Send(sender, "secret1", rcpt, "TRASH-" & token)
        ' Only two mails arrive, so the refuse rule caught REFUSE despite the case. trash- does
        ' not match the case-matched TRASH- rule and lands in folder 0, while TRASH- goes to -4.
        ' Ordinal order puts "-4:" first because "-" sorts before "0".
        Assert.Equal({"-4:TRASH-" & token, "0:trash-" & token}, Mail.Mails(rcpt).OrderBy(Function(m) m, StringComparer.Ordinal).ToArray())

        ' act=up lifts the second inbound rule above the first, even though the outbound rule sits
        ' between them in numbering.
        Click(b, "act=up", "id=" & second)
        Assert.Equal({"trash-" & token, "refuse-" & token}, Rules(b, 1).Where(Function(r) r.EndsWith(token)).ToArray())
        Dim d As Dictionary(Of String, String) = Fields(b.Get("/admin/Filter_edit.aspx?id=" & first))
        Assert.Equal("refuse-" & token, d("txtSubjectValue"))
        ' Relation 8 is listed with the MATCH_REGEX text in front of the value.
        d("txtRuleName") = "renamed-" & token : d("cboSubjectRel") = "8" : d("Button1") = "x"
        Post(b, d)
        Assert.Contains("renamed-" & token, Rules(b, 1))
        Assert.Contains(Browser.Text("English", "MATCH_REGEX") & " refuse-" & token, b.Html)
        ' Saving through Filter_edit keeps the rule inbound.
        Assert.Equal(True, Db.Run("select inbound from tblSysRule where id=@p0", first))
        Click(b, "act=del", "id=" & first)
        Click(b, "act=del", "id=" & second)
        Click(b, "act=del", "id=" & between)
        Assert.Empty(Rules(b, 1).Where(Function(r) r.EndsWith(token)))
        ' Deleting a rule also removes its condition rows.
        Assert.Equal(0, CInt(Db.Run("select count(*) from tblSysRuleInfo where rule_id in (@p0, @p1)", first, second)))
    End Sub

    <Fact>
    Public Sub OutboundSystemFiltersAreCreatedAndEditedAsOutbound()
        Dim token As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim b As Browser = Admin()
        b.Get("/admin/filter.aspx?inbound=0")
        Click(b, "btnNew=x")
        Assert.EndsWith("/admin/Filter_edit2.aspx?inbound=0", b.Url)
        ' The From value is stored with field_type 0 and the Sender value with field_type 5, as
        ' the queries below check.
        Dim id As Long = NewRule(b, "Filter_edit2.aspx?inbound=0", "out-" & token, token, "act=chkBounce", "chkSenderEnabled=on", "txtSenderValue=boss@" & token, "chkFromEnabled=on", "txtFromValue=me@" & token)
        Assert.Contains("/admin/filter.aspx?inbound=0", b.Url)
        Assert.Contains("out-" & token, Rules(b, 0))
        Assert.Equal(True, Db.Run("select bounce from tblSysRule where id=@p0", id))
        Assert.Equal("me@" & token, Db.Run("select field_value from tblSysRuleInfo where rule_id=@p0 and field_type=0", id))
        Assert.Equal("boss@" & token, Db.Run("select field_value from tblSysRuleInfo where rule_id=@p0 and field_type=5", id))
        Dim d As Dictionary(Of String, String) = Fields(b.Get("/admin/Filter_edit2.aspx?id=" & id))
        Assert.Equal("boss@" & token, d("txtSenderValue"))
        d("Button1") = "x"
        Post(b, d)
        ' Re-saving through Filter_edit2 by id keeps the rule outbound.
        Assert.Equal(False, Db.Run("select inbound from tblSysRule where id=@p0", id))
        Click(b, "act=del", "id=" & id)
        ' A condition on the body alone is a condition too.
        d = Fields(b.Get("/admin/Filter_edit2.aspx?inbound=0"))
        d("txtRuleName") = "body-" & token : d("chkBodyTextEnabled") = "on" : d("txtBodyTextValue") = token : d("act") = "chkBounce" : d("Button1") = "x"
        Post(b, d)
        Assert.Contains("body-" & token, Rules(b, 0))
    End Sub

    <Fact>
    Public Sub LogPageShowsTheDaysSmtpLogOfTheChosenType()
        Dim sender As String = Db.NewMailbox("secret1"), rcpt As String = Db.NewMailbox("secret2")
        Mail.Send(sender, "secret1", rcpt, "Logged")
        ' The log file is named after today's date. The loop waits up to 50 × 100 ms = 5 s for the
        ' delivery to be logged.
        Dim log As String = IO.Path.Combine(Mail.BinPath, "log", "SMTP" & Today.ToString("yyMMdd") & ".log")
        For i As Integer = 1 To 50
            If IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).Contains(rcpt) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim b As New Browser
        ' The page is fetched by a browser that has not signed in. The arrow in the log line
        ' appears HTML-encoded.
        Assert.Contains("SaveMail: " & sender & "-&gt;" & rcpt, b.Get("/admin/log.aspx?class=0&type=1&date=" & Today.ToString("yyyy-MM-dd")))
        Assert.DoesNotContain("SaveMail:", b.Get("/admin/log.aspx?class=0&type=2"))
        Assert.DoesNotContain("SaveMail:", b.Get("/admin/log.aspx?class=1&type=1"))
    End Sub

    <Fact>
    Public Sub BroadcastReachesTheInboxOfEveryUser()
        Dim one As String = Db.NewMailbox("secret1"), two As String = Db.NewMailbox("secret2")
        Dim subject As String = "Notice " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim b As Browser = Admin()
        b.Get("/admin/message.aspx")
        Click(b, "txtSubject=" & subject, "txtBody=Maintenance tonight", "Button1=x")
        Assert.Equal(Browser.Text("English", "BROAD_MSG_OK"), SignInTests.Message(b.Html))
        ' Delivery is waited for up to 100 × 300 ms = 30 s.
        For i As Integer = 1 To 100
            If Mail.Mails(one).Count > 0 AndAlso Mail.Mails(two).Count > 0 Then Exit For
            Threading.Thread.Sleep(300)
        Next
        ' Each new mailbox holds only the broadcast, in folder 0.
        Assert.Equal({"0:" & subject}, Mail.Mails(one))
        Assert.Equal({"0:" & subject}, Mail.Mails(two))
    End Sub

    <Fact>
    Public Sub QueueListsEveryQueuedRecipient()
        Dim sender As String = Db.NewMailbox("secret1")
        ' The recipient is a random address outside the test's own domains.
        Dim rcpt As String = "q" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.org"
        Mail.Send(sender, "secret1", rcpt, "Away")
        Dim b As Browser = Admin()
        b.Get("/admin/queue.aspx")
        Dim csv() As String = Click(b, "Grid1$Button1=Excel").Split({vbCrLf}, StringSplitOptions.None)
        ' The Excel export of the queue must hold exactly one row with this sender and recipient
        ' followed by 0.
        Assert.Single(csv, Function(l) l.Contains("," & sender & "," & rcpt & ",0,"))
    End Sub

    <Fact>
    Public Sub FeedbackPageOpens()
        Dim b As Browser = Admin()
        Assert.Contains(">Feedback<", b.Get("/admin/Feedback.aspx"))
    End Sub
End Class
