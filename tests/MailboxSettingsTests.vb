''' <summary>The mailbox settings pages, as a signed-in mailbox user uses them.</summary>
Public Class MailboxSettingsTests
    ''' <summary>Signs a new mailbox user in; returns his browser and (in Email) his address.</summary>
    Public Shared Function NewUser(ByRef Email As String) As Browser
        ' The mailbox is created and signed into with the same password, secret1. Email is filled
        ' through ByRef, so callers pass in Nothing and read the address back.
        Email = Db.NewMailbox("secret1")
        Dim b As New Browser
        SignInTests.SignIn(b, Email, "secret1", 3)
        Return b
    End Function

    ''' <summary>The value of the selected option of a drop-down list on the page.</summary>
    Public Shared Function Selected(ByVal Html As String, ByVal Name As String) As String
        Return Regex.Match(Html, "name=""" & Name & """.*?<option selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline).Groups(1).Value
    End Function

    ''' <summary>The value of a text box on the page.</summary>
    Public Shared Function Text(ByVal Html As String, ByVal Name As String) As String
        ' The first match picks out the whole input tag, so its attributes may come in any order.
        ' The second match reads its value, and HtmlDecode turns entities back into text. A
        ' missing tag or value yields "".
        Dim tag As String = Regex.Match(Html, "<input[^>]*name=""" & Name & """[^>]*>").Value
        Return Web.HttpUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>
    ''' Finds the input tag whose id comes right after "&lt;input" and reports whether the text
    ''' "checked" appears anywhere inside it.
    ''' </summary>
    Public Shared Function Checked(ByVal Html As String, ByVal Id As String) As Boolean
        Return Regex.Match(Html, "<input id=""" & Id & """[^>]*>").Value.Contains("checked")
    End Function

    ''' <summary>The HTML body in compose's editor.</summary>
    Private Shared Function Editor(ByVal Html As String) As String
        ' [^<]* only matches content without a raw "<". HTML in the editor is entity-encoded, so
        ' it is decoded here before comparing.
        Return Web.HttpUtility.HtmlDecode(Regex.Match(Html, "<textarea name=""htmlEditor""[^>]*>([^<]*)</textarea>").Groups(1).Value)
    End Function

    ''' <summary>
    ''' Reads one column of the user's tblUser row through Db.Run. Assertions compare the raw
    ''' database value, so a bit column comes back as a Boolean, not a string.
    ''' </summary>
    Private Shared Function Field(ByVal Email As String, ByVal Column As String) As Object
        Return Db.Run("select " & Column & " from tblUser where email=@p0", Email)
    End Function

    ''' <summary>
    ''' The settings page must link, in this order, to exactly these five pages. Each one must load
    ''' at its own URL and contain a form, which means no redirect took place.
    ''' </summary>
    <Fact>
    Public Sub SettingsMenuLeadsToEachPage()
        Dim email As String = Nothing
        Dim b As Browser = NewUser(email)
        Dim html As String = b.Get("/mailbox/setup.aspx")
        Dim links As String() = Regex.Matches(html, "<a id=""A\d"" href=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal({"user_info.aspx", "filter.aspx", "User_Sign_List.aspx", "UserOption.aspx", "AutoReply.aspx"}, links)
        For Each link As String In links
            b.Get("/mailbox/" & link)
            Assert.EndsWith("/mailbox/" & link, b.Url)
            Assert.Contains("<form", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub PersonalInfoIsSavedAndShownAgain()
        Dim email As String = Nothing
        Dim b As Browser = NewUser(email)
        b.Get("/mailbox/user_info.aspx")
        ' A new user has no gender selected, so Selected finds no match and returns "".
        Assert.Equal("", Selected(b.Html, "cboGender"))
        b.Submit("txtUsername=Ann Lee", "txtCardID=X9", "cboGender=0", "cboYear=1985", "cboMonth=7", "cboDay=14", "cboMarital=married", "txtCountry=NL", _
                 "txtProvince=ZH", "txtEducation=MSc", "txtTel=123", "txtMobile=456", "txtFax=789", "txtDept=Ops", "txtPosition=Lead", "txtAddress=Main 1", "txtZip=1234", "btnOK=OK")
        Assert.EndsWith("/mailbox/setup.aspx", b.Url)
        Dim html As String = b.Get("/mailbox/user_info.aspx")
        ' Every list value and text box posted above must come back in the form when the page is
        ' reloaded.
        Assert.Equal({"0", "1985", "7", "14", "married"}, {"cboGender", "cboYear", "cboMonth", "cboDay", "cboMarital"}.Select(Function(n) Selected(html, n)).ToArray())
        Assert.Equal({"Ann Lee", "X9", "NL", "ZH", "MSc", "123", "456", "789", "Ops", "Lead", "Main 1", "1234"}, _
                     {"txtUsername", "txtCardID", "txtCountry", "txtProvince", "txtEducation", "txtTel", "txtMobile", "txtFax", "txtDept", "txtPosition", "txtAddress", "txtZip"}.Select(Function(n) Text(html, n)).ToArray())
        ' Gender option "0" is stored as False in tblUser, and option "1" later shows as selected.
        Assert.Equal(False, Field(email, "gender"))
        b.Submit("txtUsername=Ann Lee", "cboGender=1", "cboYear=1985", "cboMonth=7", "cboDay=14", "btnOK=OK")
        Assert.Equal("1", Selected(b.Get("/mailbox/user_info.aspx"), "cboGender"))
        ' Cancel goes back to setup.aspx without saving, so user_name keeps "Ann Lee" instead of
        ' "Someone else".
        b.Submit("txtUsername=Someone else", "cboGender=1", "cboYear=1985", "cboMonth=7", "cboDay=14", "btnCancel=Cancel")
        Assert.EndsWith("/mailbox/setup.aspx", b.Url)
        Assert.Equal("Ann Lee", Field(email, "user_name"))
    End Sub

    ''' <summary>
    ''' A page size outside 1 to 100, or one that is not a number, must land on error.aspx and leave
    ''' the saved value unchanged.
    ''' </summary>
    <Fact>
    Public Sub OptionsAreSavedAndAPageSizeOutside1To100IsRefused()
        Dim email As String = Nothing
        Dim b As Browser = NewUser(email)
        b.Get("/mailbox/UserOption.aspx")
        b.Submit("txtViewCount=30", "txtRePrefix=AW: ", "delgo=optDelGoNext", "notice=optNotice2", "chkSaveSent=on", "chkShowAddress=on", "Button1=OK")
        Assert.EndsWith("/mailbox/setup.aspx", b.Url)
        ' The save answers with its redirect alone, with no failure message.
        Dim req As HttpWebRequest = WebRequest.Create(Browser.Site & "/mailbox/UserOption.aspx")
        ' AllowAutoRedirect is off, so the body checked below is the save's own response and not
        ' the setup page it redirects to. The browser's cookies carry the session.
        req.CookieContainer = b.Cookies : req.AllowAutoRedirect = False : req.Method = "POST" : req.ContentType = "application/x-www-form-urlencoded"
        ' The __VIEWSTATE from a fresh GET is sent back URL-encoded. "AW:+" is the form encoding
        ' of "AW: ".
        Dim form() As Byte = System.Text.Encoding.UTF8.GetBytes("__VIEWSTATE=" & WebUtility.UrlEncode(Regex.Match(b.Get("/mailbox/UserOption.aspx"), "name=""__VIEWSTATE""[^>]*value=""([^""]*)""").Groups(1).Value) & _
            "&txtViewCount=30&txtRePrefix=AW:+&delgo=optDelGoNext&notice=optNotice2&chkSaveSent=on&chkShowAddress=on&Button1=OK")
        req.GetRequestStream().Write(form, 0, form.Length)
        Using res As HttpWebResponse = req.GetResponse()
            Assert.DoesNotContain("alert(", New IO.StreamReader(res.GetResponseStream()).ReadToEnd())
        End Using
        ' Unsent checkboxes (chkAddOrigin, chkViewName) are stored as False. The radio choice
        ' optNotice2 is stored as noticeto 2, and optDelGoNext as delgonext True.
        Assert.Equal({"30", "AW: ", "True", "2", "True", "False", "False", "True"}, _
                     {"viewcount", "reprefix", "delgonext", "noticeto", "savesent", "addorigin", "viewname", "showaddress"}.Select(Function(c) CStr(Field(email, c))).ToArray())
        Dim html As String = b.Get("/mailbox/UserOption.aspx")
        Assert.Equal("30", Text(html, "txtViewCount"))
        Assert.True(Checked(html, "optDelGoNext") And Checked(html, "optNotice2") And Checked(html, "chkSaveSent") And Not Checked(html, "chkAddOrigin"))
        ' "101" is above 100 and "ten" is not a number, so both must end on error.aspx.
        For Each size As String In {"101", "ten"}
            b.Get("/mailbox/UserOption.aspx")
            b.Submit("txtViewCount=" & size, "txtRePrefix=Re: ", "Button1=OK")
            Assert.Contains("/error.aspx", b.Url)
        Next
        ' The refused sizes left the earlier 30 in place.
        Assert.Equal(30, Field(email, "viewcount"))
    End Sub

    <Fact>
    Public Sub ComposeAndTheInboxFollowTheSavedOptions()
        Dim email As String = Nothing
        Dim b As Browser = NewUser(email)
        Dim bob As String = Db.NewMailbox("secret2")
        ' Three mails from a second mailbox give the inbox more mails than the page size of 2 set
        ' below.
        For Each subject As String In {"one", "two", "three"}
            Mail.Send(bob, "secret2", email, subject)
        Next
        b.Get("/mailbox/user_info.aspx")
        b.Submit("txtUsername=Ann Lee", "btnOK=OK")
        b.Get("/mailbox/UserOption.aspx")
        b.Submit("txtViewCount=2", "txtRePrefix=AW: ", "delgo=optDelGoFolder", "notice=optNotice0", "chkViewName=on", "Button1=OK")
        ' With viewcount 2, the inbox lists only two of the three mails in folder 0.
        Assert.Equal(2, Regex.Matches(b.Get("/mailbox/inbox.aspx"), "read.aspx\?folder=0").Count)
        ' With addorigin off the editor stays empty even though a message is passed. With
        ' showaddress off there is no address_list link, and with savesent off the save box is
        ' unchecked. The reply prefix "AW: " is put before "Hi".
        Dim html As String = b.Get("/mailbox/compose.aspx?act=reply&headerto=" & bob & "&headersubject=Hi&useHtmlTag=on&message=original")
        Assert.Equal("AW: Hi", Text(html, "headersubject"))
        Assert.Equal("", Editor(html))
        Assert.DoesNotContain("address_list.aspx", html)
        Assert.False(Checked(html, "chkSave_sentmsg"))
        b.Submit("chkHTML=on", "headerto=" & bob, "headersubject=AW: Hi", "htmlEditor=thanks", "btnSend=Send")
        ' With the save box unchecked, sending stores nothing in the sender's folder -2.
        Assert.Empty(Mail.Mails(email).Where(Function(m) m.StartsWith("-2:")))
        Dim id As Object = Db.Run("select m.id from tblMail m join tblUser u on u.id=m.u_id where u.email=@p0", bob)
        ' Because chkViewName was on, the delivered file's From carries the user_name "Ann Lee" as
        ' its display name.
        Assert.Equal("Ann Lee", New BrisaTo.Mime.MimeParser(IO.Path.Combine(Mail.BinPath, "mailbox", bob.Substring(4), "ann", "0", id & ".eml")).From.Name)
        b.Get("/mailbox/UserOption.aspx")
        ' The opposite settings: page size 15, the "Re: " prefix, and save-sent, add-origin and
        ' show-address all on.
        b.Submit("txtViewCount=15", "txtRePrefix=Re: ", "chkSaveSent=on", "chkAddOrigin=on", "chkShowAddress=on", "Button1=OK")
        html = b.Get("/mailbox/compose.aspx?act=reply&headersubject=Hi&useHtmlTag=on&message=original")
        Assert.Equal("Re: Hi", Text(html, "headersubject"))
        Assert.Equal("original", Editor(html))
        Assert.Contains("address_list.aspx", html)
        Assert.True(Checked(html, "chkSave_sentmsg"))
        ' Page size 15 now shows all three inbox mails.
        Assert.Equal(3, Regex.Matches(b.Get("/mailbox/inbox.aspx"), "read.aspx\?folder=0").Count)
    End Sub

    <Fact>
    Public Sub AutoReplyNeedsItsTextAndThenAnswersMail()
        Dim email As String = Nothing
        Dim b As Browser = NewUser(email)
        b.Get("/mailbox/AutoReply.aspx")
        b.Submit("reply=optEnabled", "txtReply=", "Button1=OK")
        ' Enabling auto reply with an empty text is refused with the MARKED_REQ message.
        Assert.Equal(Browser.Text("English", "MARKED_REQ"), SignInTests.Message(b.Html))
        b.Get("/mailbox/AutoReply.aspx")
        ' A text of 2001 characters is refused with AUTO_REPLY_TEXT_LEN.
        b.Submit("reply=optEnabled", "txtReply=" & New String("x"c, 2001), "Button1=OK")
        Assert.Equal(Browser.Text("English", "AUTO_REPLY_TEXT_LEN"), SignInTests.Message(b.Html))
        ' Neither refusal turned auto_reply on.
        Assert.Equal(False, Field(email, "auto_reply"))
        b.Get("/mailbox/AutoReply.aspx")
        b.Submit("reply=optEnabled", "txtReply=Away until Monday", "Button1=OK")
        Assert.EndsWith("/mailbox/setup.aspx", b.Url)
        Dim sender As String = Db.NewMailbox("secret2")
        Mail.Send(sender, "secret2", email, "Are you there")
        ' The sender gets exactly one mail in folder 0, titled "<address>'s auto reply: " followed
        ' by the original subject.
        Assert.Equal({"0:" & email & "'s auto reply: Are you there"}, Mail.Mails(sender))
        b.Get("/mailbox/AutoReply.aspx")
        b.Submit("reply=optDisabled", "txtReply=", "Button1=OK")
        Mail.Send(sender, "secret2", email, "Back yet")
        ' Once auto reply is disabled, a second mail brings no new reply, so the sender still has
        ' 1 mail.
        Assert.Equal(1, Mail.Mails(sender).Count)
    End Sub

    ''' <summary>Saves a signature through its form (id 0: a new one); returns the page reached.</summary>
    Private Shared Function SaveSign(ByVal b As Browser, ByVal Id As Object, ByVal Name As String, ByVal IsDefault As Boolean) As String
        ' An Id of Nothing opens the form without a query string, which gives a new signature. Any
        ' other value edits that signature.
        b.Get("/mailbox/User_Sign.aspx" & If(Id Is Nothing, "", "?id=" & Id))
        ' "x=1" takes the place of chkDefault, so the checkbox is absent from the post and the
        ' signature is saved as not default.
        Return b.Submit("txtSignName=" & Name, "txtSignature=-- " & Name, If(IsDefault, "chkDefault=on", "x=1"), "btnOk=OK")
    End Function

    <Fact>
    Public Sub SignaturesAreListedEditedAndOneIsTheDefault()
        Dim email As String = Nothing
        Dim b As Browser = NewUser(email)
        SaveSign(b, Nothing, "Work", True)
        Dim html As String = SaveSign(b, Nothing, "Home", True)
        Assert.EndsWith("/mailbox/User_Sign_List.aspx", b.Url)
        Dim ids As String() = Regex.Matches(html, "<a href=""User_Sign.aspx\?id=(\d+)"">(\w+)</a>").Cast(Of Match).Select(Function(m) m.Groups(2).Value & m.Groups(1).Value).ToArray()
        Assert.Equal(2, ids.Length)
        Dim uid As Object = Field(email, "id")
        ' Saving Home as default after Work leaves Home as the user's default.
        Assert.Equal("Home", Db.Run("select sign_name from tblUserSign where isDefault=1 and u_id=@p0", uid))
        Dim work As String = ids.First(Function(s) s.StartsWith("Work")).Substring(4)
        b.Get("/mailbox/User_Sign.aspx?id=" & work)
        Assert.Equal("Work", Text(b.Html, "txtSignName"))
        ' Saving Work again with the box checked moves the default back to Work.
        SaveSign(b, work, "Work", True)
        Assert.Equal("Work", Db.Run("select sign_name from tblUserSign where isDefault=1 and u_id=@p0", uid))
        Assert.Equal("-- Work", Db.Run("select sign_content from tblUserSign where id=@p0", work))
        ' A new compose page fills txtEditor with the default signature's content.
        Assert.Equal("-- Work", Regex.Match(b.Get("/mailbox/compose.aspx?act=new"), "<textarea[^>]*name=""txtEditor""[^>]*>([^<]*)</textarea>").Groups(1).Value.Trim())
    End Sub

    <Fact>
    Public Sub ASignatureNameTakenByTheSameUserOrOneTooManyIsRefused()
        Dim email As String = Nothing, other As String = Nothing
        Dim b As Browser = NewUser(email), b2 As Browser = NewUser(other)
        SaveSign(b, Nothing, "Work", False)
        ' The same name under a different user is accepted.
        SaveSign(b2, Nothing, "Work", False)
        Assert.EndsWith("/mailbox/User_Sign_List.aspx", b2.Url)
        SaveSign(b, Nothing, "Work", False)
        ' The same user saving "Work" twice gets KEY_EXIST with the name filled into its
        ' placeholder.
        Assert.Equal(String.Format(Browser.Text("English", "KEY_EXIST"), "Work"), SignInTests.Message(b.Html))
        Dim uid As Object = Field(email, "id")
        ' s2 to s500 add 499 rows. With the existing "Work" row that makes 500 signatures.
        For i As Integer = 2 To 500
            Db.Run("insert into tblUserSign (u_id, sign_name, sign_content) values (@p0, @p1, 'x')", uid, "s" & i)
        Next
        SaveSign(b, Nothing, "One more", False)
        Assert.Equal(Browser.Text("English", "TOO_MANY_SIGN"), SignInTests.Message(b.Html))
        ' The refused save left the count at 500.
        Assert.Equal(500, Db.Run("select count(*) from tblUserSign where u_id=@p0", uid))
    End Sub

    <Fact>
    Public Sub HelpPageOpensWithoutSigningIn()
        ' A fresh Browser holds no session, so the help page must load without signing in.
        Dim html As String = New Browser().Get("/mailbox/help.aspx")
        Assert.Contains("Address book", html)
    End Sub
End Class
