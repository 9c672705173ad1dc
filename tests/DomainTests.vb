''' <summary>The domain administrator's pages, through the running site.</summary>
Public Class DomainTests
    ''' <summary>A new domain with the given users (password secret1), its administrator signed in.</summary>
    Private Shared Function SignedIn(ByRef Domain As String, ByVal ParamArray Users() As String) As Browser
        ' Users are inserted directly with user_name equal to the user and the password stored as
        ' BrisaTo.DES.Encrypt gives it, a form that later sign-ins as these users accept.
        Domain = Db.NewDomain("secret1")
        For Each u As String In Users
            Db.Run("insert into tblUser ([user], [domain], pass, [path], user_name) values (@p0, @p1, @p2, '', @p0)", u, Domain, BrisaTo.DES.Encrypt("secret1", "CHANGEME", ""))
        Next
        Dim b As New Browser
        ' The administrator signs in with the bare domain name as login.
        SignInTests.SignIn(b, Domain, "secret1", 1)
        Return b
    End Function

    Private Shared Function Rows(ByVal Html As String) As String()
        ' The regex is case-sensitive, so it counts only the grid's "User_edit.aspx" links and not
        ' the short list's "user_edit.aspx" ones.
        Return Regex.Matches(Html, "<a href=""User_edit.aspx\?user=([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub UserGridPagesGoesToAPageAndExportsEveryRow()
        Dim domain As String = Nothing
        ' Range(10, 30) makes u10 to u39, all two digits, so text order equals number order; 30
        ' rows at 25 a page leave 5 for page 2.
        Dim b As Browser = SignedIn(domain, Enumerable.Range(10, 30).Select(Function(i) "u" & i).ToArray())
        Assert.Equal(25, Rows(b.Get("/domain/User_List.aspx")).Length)
        Assert.Contains("Records 1 to 25 of 30, page 1 of 2", b.Html)
        Assert.Equal({"u35", "u36", "u37", "u38", "u39"}, Rows(b.Submit("__EVENTTARGET=DataGrid1$LBtnNext")))
        ' Going to page 1 shows u10 first; page 9 does not exist and lands on the last page,
        ' starting with u35.
        Assert.Equal("u10", Rows(b.Submit("DataGrid1$txtGo=1", "DataGrid1$btnGO=GO"))(0))
        Assert.Equal("u35", Rows(b.Submit("DataGrid1$txtGo=9", "DataGrid1$btnGO=GO"))(0))
        ' Button2 opens the query fields before btnFind posts them; relation 0 with the full user
        ' name finds only that user.
        b.Submit("Button2=Query")
        Assert.Equal({"u10"}, Rows(b.Submit("btnFind=Query", "v_user=u10", "R_user=0", "cboOrder=user")))
        b.Get("/domain/User_List.aspx")
        ' The export is CSV text sent as an Excel type; it has a first line plus all 30 users, not
        ' just the current page.
        Dim csv As String = b.Submit("DataGrid1$Button1=Excel")
        Assert.Equal("application/vnd.ms-excel", b.ContentType)
        Dim lines() As String = csv.Trim().Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(31, lines.Length)
        ' Both of the first columns hold "u10", since SignedIn set the user name to the user.
        Assert.StartsWith("u10,u10,", lines(1))
    End Sub

    ''' <summary>Waits up to 20 seconds for at least Count mails stored for a user.</summary>
    Private Shared Function MailsSoon(ByVal Email As String, ByVal Count As Integer) As List(Of String)
        ' After the last of the 40 half-second waits the list is returned as it is, so a short
        ' count shows in the assert.
        For i As Integer = 1 To 40
            If Mail.Mails(Email).Count >= Count Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Return Mail.Mails(Email)
    End Function

    <Fact>
    Public Sub BroadcastReachesEveryInboxAndAnotherCanFollow()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann", "bob")
        b.Get("/domain/message.aspx")
        b.Submit("txtSubject=Office closed", "txtBody=On Friday", "Button1=Send")
        Assert.Contains("/Hint.aspx", b.Url)
        ' Each inbox is polled because the mail may arrive after the reply; entries read as a
        ' number, a colon and the subject.
        Assert.Equal({"0:Office closed"}, MailsSoon("ann@" & domain, 1))
        Assert.Equal({"0:Office closed"}, MailsSoon("bob@" & domain, 1))
        Dim user As New Browser
        SignInTests.SignIn(user, "bob@" & domain, "secret1", 3)
        ' The recipient, signing in with the password SignedIn stored, sees the broadcast on the
        ' inbox page.
        Assert.Contains("Office closed", user.Get("/mailbox/inbox.aspx"))
        ' Polls up to 10 seconds (20 × 500 ms) for the broadcast row to get a finish date; the
        ' second broadcast is sent only after that.
        For i As Integer = 1 To 20
            If Not IsDBNull(Db.Run("select finish_date from tblBroadcastMsg where [domain]=@p0", domain)) Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.IsType(Of DateTime)(Db.Run("select finish_date from tblBroadcastMsg where [domain]=@p0", domain))
        b.Get("/domain/message.aspx")
        b.Submit("txtSubject=Open again", "txtBody=On Monday", "Button1=Send")
        Assert.Contains("/Hint.aspx", b.Url)
        ' The second broadcast is accepted, so the first inbox now holds two mails.
        Assert.Equal(2, MailsSoon("ann@" & domain, 2).Count)
    End Sub

    Private Shared Function Message(ByVal Html As String) As String
        Return SignInTests.Message(Html)
    End Function

    <Fact>
    Public Sub SignedInAdministratorGetsTopMenuAndMainFrames()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain)
        ' After sign-in the frame page holds the top bar, the menu in the "menu" frame and the
        ' user grid in the "main" frame.
        Assert.EndsWith("/domain/index.aspx", b.Url)
        Assert.Contains("src=""top.aspx""", b.Html)
        Assert.Contains("name=""menu"" src=""main.aspx""", b.Html)
        Assert.Contains("name=""main"" src=""User_List.aspx""", b.Html)
        Assert.Contains(domain, b.Get("/domain/top.aspx"))
        Dim menu As String = b.Get("/domain/main.aspx")
        ' The menu must link every page, with the filter page once for inbound=1 and once for
        ' inbound=0.
        For Each page As String In {"user_list2.aspx", "User_List.aspx", "user_edit.aspx", "domain_limit.aspx", "com_info.aspx", "Password.aspx", "filter.aspx?inbound=1", "filter.aspx?inbound=0", "message.aspx"}
            Assert.Contains("href=""" & page & """", menu)
        Next
    End Sub

    <Theory>
    <InlineData("0", "Ann Lee")>
    <InlineData("7", "n Le")>
    Public Sub UserListSearchesByNameWithASpaceAndSortsDescending(ByVal Relation As String, ByVal Value As String)
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann", "bob", "cat")
        ' Every user but the second gets the same two-word name, so searching a value with a space
        ' is covered.
        Db.Run("update tblUser set user_name='Ann Lee' where [domain]=@p0 and [user]<>'bob'", domain)
        b.Get("/domain/User_List.aspx")
        b.Submit("Button2=Query")
        ' Relation 0 matches the whole name and relation 7 a fragment from inside it; chkDesc
        ' reverses the user order, putting the later user first.
        Assert.Equal({"cat", "ann"}, Rows(b.Submit("btnFind=Query", "v_user_name=" & Value, "R_user_name=" & Relation, "cboOrder=user", "chkDesc=on")))
        ' The result page still carries the hidden delete confirmation field.
        Assert.Contains("name=""_DEL_CONFIRM""", b.Html)
    End Sub

    <Fact>
    Public Sub ShortListShowsTwoHundredUsersAPageWithAPageMenu()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain)
        ' 201 users padded to three digits, u001 to u201, so text order equals number order; the
        ' domain has no other users.
        For i As Integer = 1 To 201
            Db.Run("insert into tblUser ([user], [domain], pass) values (@p0, @p1, 'x')", "u" & i.ToString("000"), domain)
        Next
        Dim html As String = b.Get("/domain/user_list2.aspx")
        ' At 200 a page, only u201 is left for page 2, which the page menu offers.
        Assert.Equal(200, Regex.Matches(html, "href=""user_edit.aspx\?user=").Count)
        Assert.Contains("<option value=""user_list2.aspx?page=2"">", html)
        html = b.Get("/domain/user_list2.aspx?page=2")
        Assert.Equal({"u201"}, Regex.Matches(html, "href=""user_edit.aspx\?user=([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray())
    End Sub

    ''' <summary>Posts the new-user form with these fields besides a valid user "carl".</summary>
    Private Shared Function NewUser(ByVal b As Browser, ByVal ParamArray Fields() As String) As String
        b.Get("/domain/user_edit.aspx")
        ' Extra fields follow the defaults; the refusal tests expect a repeated field such as
        ' txtUser to replace its default.
        Return b.Submit({"txtUser=carl", "txtPass=secret9", "txtSize=5", "chkEnabled=on", "chkWebLogin=on", "Button1=Save"}.Concat(Fields).ToArray())
    End Function

    <Fact>
    Public Sub NewUserIsStoredWithItsSettingsCanSignInAndKeepsHisDeptOnEdit()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain)
        NewUser(b, "txtUsername=Carl C", "txtDept=Sales", "txtDiskSize=2", "txtOutDate=2030-01-31", "txtForward=x@example.org", _
                "chkForwardEnabled=on", "chkSaveForward=on", "chkAutoReplyEnabled=on", "txtAutoReply=Away")
        Assert.Equal(Browser.Text("English", "NEW_USER_OK"), Message(b.Html))
        Dim email As String = "carl@" & domain
        ' Sizes are typed in MB: txtSize 5 is stored as 5 × 1048576 = 5242880 bytes, and
        ' txtDiskSize 2 as 2097152.
        Assert.Equal(5L * 1048576, CLng(Db.Run("select size from tblUser where email=@p0", email)))
        Assert.Equal(2L * 1048576, CLng(Db.Run("select disk_size from tblUser where email=@p0", email)))
        ' Forward, auto-reply and out date land in separate columns, the check boxes as True; only
        ' the year of the date is compared.
        Assert.Equal("x@example.org|True|True|Away|2030", Db.Run("select forward from tblUser where email=@p0", email) & "|" & _
            Db.Run("select save_forward from tblUser where email=@p0", email) & "|" & Db.Run("select auto_reply from tblUser where email=@p0", email) & "|" & _
            Db.Run("select reply_text from tblUser where email=@p0", email) & "|" & CDate(Db.Run("select out_date from tblUser where email=@p0", email)).Year)
        ' Creating the user also creates the mailbox folder "0" on disk under Mail.BinPath.
        Assert.True(IO.Directory.Exists(IO.Path.Combine(Mail.BinPath, "mailbox", domain, "carl", "0")))
        b.Get("/domain/user_edit.aspx?user=carl")
        ' The edit leaves txtDept out, yet the department must stay as it was.
        b.Submit("txtUsername=Carl D", "chkEnabled=on", "chkWebLogin=on", "Button1=Save")
        Assert.Equal(Browser.Text("English", "SAVE_OK"), Message(b.Html))
        Assert.Equal("Carl D|Sales", Db.Run("select user_name from tblUser where email=@p0", email) & "|" & Db.Run("select dept from tblUser where email=@p0", email))
        Dim user As New Browser
        ' The new user signs in with the password typed into the form.
        SignInTests.SignIn(user, email, "secret9", 3)
        Assert.EndsWith("/mailbox/index.aspx", user.Url)
    End Sub

    <Theory>
    <InlineData("txtUser=ann", "USERNAME_EXISTED")>
    <InlineData("txtUser=a b", "INVALID_USERNAME")>
    <InlineData("txtPass=abc", "PASSWORD_LENGTH")>
    <InlineData("txtSize=five", "NUMERIC_REQ")>
    <InlineData("txtOutDate=someday", "INVALID_DATE")>
    Public Sub WrongOrTakenInputIsRefusedWithItsMessage(ByVal Field As String, ByVal Key As String)
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann")
        ' Each bad field gives a message starting with its text, and the domain still has its
        ' single user, so nothing was stored.
        Assert.StartsWith(Browser.Text("English", Key), Message(NewUser(b, Field)))
        Assert.Equal(1, CInt(Db.Run("select count(*) from tblUser where [domain]=@p0", domain)))
    End Sub

    <Theory>
    <InlineData(1, -1, "5", "USER_CNT_LIMIT")>
    <InlineData(2, -1, "5", "NEW_USER_OK")>
    <InlineData(-1, 20, "11", "NO_SPACE")>
    <InlineData(-1, 20, "9", "NEW_USER_OK")>
    <InlineData(-1, 20, "-1", "NO_SPACE")>
    Public Sub NewUserMustFitTheDomainsUserCountAndSpace(ByVal MaxUser As Integer, ByVal DomainMB As Integer, ByVal SizeMB As String, ByVal Key As String)
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann")
        ' -1 is stored as it is; otherwise MB become bytes, so 20 gives 20971520.
        Db.Run("update tblDomain set max_user=@p1, size=@p2 where [domain]=@p0", domain, MaxUser, If(DomainMB = -1, -1L, DomainMB * 1048576L))
        ' With one user present, a count limit of 1 refuses another and 2 allows it; in 20 MB a 9
        ' MB mailbox fits, while 11 MB or -1 does not.
        Assert.Equal(String.Format(Browser.Text("English", Key), MaxUser), Message(NewUser(b, "txtSize=" & SizeMB)))
    End Sub

    <Fact>
    Public Sub DeletingAUserRemovesHisRowsRulesAndMailboxFolder()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain)
        NewUser(b)
        Dim id As Object = Db.Run("select id from tblUser where email=@p0", "carl@" & domain)
        ' A rule row tied to the user's id lets the test check that deletion removes rules too.
        Db.Run("insert into tblRule (name, u_id) values ('r', @p0)", id)
        b.Get("/domain/user_del.aspx?user=carl")
        Assert.Equal(Browser.Text("English", "DELETE_OK"), Message(b.Html))
        ' Both counts must be zero, so the user row and the rule are both gone.
        Assert.Equal(0, CInt(Db.Run("select count(*) from tblUser where id=@p0", id)) + CInt(Db.Run("select count(*) from tblRule where u_id=@p0", id)))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(Mail.BinPath, "mailbox", domain, "carl")))
    End Sub

    <Theory>
    <InlineData("/domain/domain_limit.aspx")>
    <InlineData("/domain/user_limit.aspx?user=ann")>
    Public Sub HostLimitsAreSavedShownWithTheirDefaultAndRemoved(ByVal Page As String)
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann")
        ' The domain page and a single user's page share this form and must behave alike.
        b.Get(Page)
        ' Hosts are sent one per line; both limits are enabled and both defaults set to 0.
        b.Submit("chkSendLimit=on", "cboSendLimitDefault=0", "txtSendLimitList=a.example.com" & vbCrLf & "b.example.org", _
                 "chkReceiveLimit=on", "cboReceiveLimitDefault=0", "txtReceiveLimitList=c.example.net", "Button1=Save")
        Assert.Equal(Browser.Text("English", "SAVE_OK"), Message(b.Html))
        Dim html As String = b.Get(Page)
        Assert.Matches("id=""txtSendLimitList""[^>]*>\s*a.example.com\r?\nb.example.org", html)
        Assert.Matches("id=""txtReceiveLimitList""[^>]*>\s*c.example.net", html)
        Assert.Matches("id=""chkSendLimit""[^>]*checked", html)
        ' The reloaded page shows both lists, the send limit checked, and both defaults selected
        ' as 0.
        Assert.Equal(2, Regex.Matches(html, "<option selected=""selected"" value=""0"">").Count)
        ' Leaving the check boxes out unchecks them; with empty lists and defaults of 1 the hosts
        ' disappear.
        b.Submit("cboSendLimitDefault=1", "txtSendLimitList=", "cboReceiveLimitDefault=1", "txtReceiveLimitList=", "Button1=Save")
        html = b.Get(Page)
        Assert.DoesNotContain("a.example.com", html)
        Assert.Equal(2, Regex.Matches(html, "<option selected=""selected"" value=""1"">").Count)
        Assert.DoesNotMatch("id=""chkSendLimit""[^>]*checked", html)
    End Sub

    <Fact>
    Public Sub CompanyProfileIsSavedAndShownAndNeedsEveryField()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain)
        b.Get("/domain/com_info.aspx")
        b.Submit("txtName=Acme", "txtAddress=1 Road", "txtLinkman=Ann", "txtTel=555", "Button1=Save")
        ' Saving redirects to the menu page; UrlDecode lets the check ignore any encoding in the
        ' address.
        Assert.EndsWith("/domain/main.aspx", Web.HttpUtility.UrlDecode(b.Url))
        Assert.Contains("value=""1 Road""", b.Get("/domain/com_info.aspx"))
        ' The name and the phone land in com_name and com_phone.
        Assert.Equal("Acme|555", Db.Run("select com_name from tblDomain where [domain]=@p0", domain) & "|" & Db.Run("select com_phone from tblDomain where [domain]=@p0", domain))
        ' Clearing a single field brings back the required-fields message.
        Assert.Equal(Browser.Text("English", "MARKED_REQ"), Message(b.Submit("txtName=Acme", "txtAddress=", "txtLinkman=Ann", "txtTel=555", "Button1=Save")))
    End Sub

    <Fact>
    Public Sub PasswordChangesOnlyWithTheOldOne()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain)
        b.Get("/domain/Password.aspx")
        ' A wrong old password is refused; the page is loaded again so the second try posts a
        ' fresh form.
        Assert.Equal(Browser.Text("English", "OLD_PASSWORD_ERR"), Message(b.Submit("txtOldPass=wrong1", "txtPass=newpass1", "txtPass2=newpass1", "Button1=OK")))
        b.Get("/domain/Password.aspx")
        Assert.Equal(Browser.Text("English", "MODIFY_PASSWORD_OK"), Message(b.Submit("txtOldPass=secret1", "txtPass=newpass1", "txtPass2=newpass1", "Button1=OK")))
        Dim again As New Browser
        ' A new Browser signs in as the administrator with the new password.
        SignInTests.SignIn(again, domain, "newpass1", 1)
        Assert.EndsWith("/domain/index.aspx", again.Url)
    End Sub

    <Fact>
    Public Sub InboundRuleIsListedEditedAndFilesMatchingMail()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann", "bob")
        b.Get("/domain/filter_edit.aspx?inbound=1")
        ' Subject relation 0 with "urgent" and sender relation 1 with "robot", filing into folder
        ' -3.
        b.Submit("txtRuleName=Urgent", "chkEnabled=on", "chkSubjectEnabled=on", "cboSubjectRel=0", "txtSubjectValue=urgent", _
                 "chkSenderEnabled=on", "cboSenderRel=1", "txtSenderValue=robot", "chkSavetoEnabled=on", "cboSaveToFolder=-3", "Button1=OK")
        Assert.Contains("/domain/filter.aspx?inbound=1", b.Url)
        ' The rule's edit link is HTML-decoded because the page encodes its query string.
        Dim link As String = Web.HttpUtility.HtmlDecode(Regex.Match(b.Html, "href=""(filter_edit.aspx\?id=[^""]*)"">Urgent<").Groups(1).Value)
        Dim html As String = b.Get("/domain/" & link)
        Assert.Contains("value=""robot""", html)
        ' The edit leaves out the sender check box, turning that condition off, so the subject
        ' alone decides.
        b.Submit("txtRuleName=Urgent mail", "chkEnabled=on", "chkSubjectEnabled=on", "chkSavetoEnabled=on", "Button1=OK")
        Assert.Contains(">Urgent mail</a>", b.Html)
        ' The rule appears only in the inbound list.
        Assert.DoesNotContain(">Urgent mail</a>", b.Get("/domain/filter.aspx?inbound=0"))
        Mail.Send("ann@" & domain, "secret1", "bob@" & domain, "URGENT news")
        Mail.Send("ann@" & domain, "secret1", "bob@" & domain, "Lunch")
        ' Without chkSubjectMatch case is ignored, so "URGENT news" is filed under -3 while
        ' "Lunch" stays under 0; ordinal sorting puts "-" before "0".
        Assert.Equal({"-3:URGENT news", "0:Lunch"}, Mail.Mails("bob@" & domain).OrderBy(Function(m) m, StringComparer.Ordinal).ToArray())
    End Sub

    <Fact>
    Public Sub OutboundRuleRefusesWhatADomainUserSends()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann", "bob")
        b.Get("/domain/filter_edit.aspx?inbound=0")
        ' chkRefuse makes this outbound rule refuse matching mail sent by a domain user.
        b.Submit("txtRuleName=No secrets", "chkEnabled=on", "chkSubjectEnabled=on", "cboSubjectRel=0", "txtSubjectValue=secret", "chkRefuse=on", "Button1=OK")
        Assert.Contains(">No secrets</a>", b.Html)
        Mail.Send("ann@" & domain, "secret1", "bob@" & domain, "Top secret")
        Mail.Send("ann@" & domain, "secret1", "bob@" & domain, "Lunch")
        ' Only the mail that does not match arrives.
        Assert.Equal({"0:Lunch"}, Mail.Mails("bob@" & domain))
    End Sub

    <Fact>
    Public Sub AdministratorOpensAUsersMailboxAndSendsFromIt()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann", "bob")
        ' user_admin opens the user's mailbox in the administrator's own browser, landing on its
        ' index.
        b.Get("/domain/user_admin.aspx?user=ann")
        Assert.EndsWith("/mailbox/index.aspx", b.Url)
        ComposeTests.Compose(b, "act=new", "headerto=bob@" & domain, "headersubject=From the office", "htmlEditor=hi", "btnSend=Send")
        Assert.Contains(Browser.Text("English", "SEND_MAIL_OK"), SignInTests.Message(b.Html))
        Assert.Equal({"0:From the office"}, Mail.Mails("bob@" & domain))
        ' The recipient gets the mail under 0, and the sender's mailbox keeps it under -2.
        Assert.Equal({"-2:From the office"}, Mail.Mails("ann@" & domain))
    End Sub

    <Fact>
    Public Sub RuleThatMindsCaseMatchesOnlyTheSameCase()
        Dim domain As String = Nothing
        Dim b As Browser = SignedIn(domain, "ann", "bob")
        b.Get("/domain/filter_edit.aspx?inbound=1")
        ' chkSubjectMatch makes the rule mind case: only the lowercase subject is filed under -3,
        ' unlike in the inbound test above.
        b.Submit("txtRuleName=Urgent", "chkEnabled=on", "chkSubjectEnabled=on", "cboSubjectRel=0", "txtSubjectValue=urgent", "chkSubjectMatch=on", _
                 "chkSavetoEnabled=on", "cboSaveToFolder=-3", "Button1=OK")
        Mail.Send("ann@" & domain, "secret1", "bob@" & domain, "URGENT news")
        Mail.Send("ann@" & domain, "secret1", "bob@" & domain, "urgent news")
        Assert.Equal({"-3:urgent news", "0:URGENT news"}, Mail.Mails("bob@" & domain).OrderBy(Function(m) m, StringComparer.Ordinal).ToArray())
    End Sub
End Class
