''' <summary>The user's filter list and editor: the form as stored in tblRule/tblRuleInfo, its checks, and delivery obeying it.</summary>
Public Class FilterEditorTests
    ''' <summary>Opens the editor (a new rule, or the given one) and saves it with the given fields.</summary>
    Private Shared Function SaveRule(ByVal b As Browser, ByVal Id As Object, ByVal ParamArray Values() As String) As String
        ' The editor page is fetched first because Submit posts the form of the page last loaded;
        ' a Nothing Id opens a blank editor, so the save creates a new rule, while an id loads
        ' that rule for editing.
        b.Get("/mailbox/filter_edit.aspx" & If(Id Is Nothing, "", "?id=" & Id))
        ' Button1=OK is appended after the caller's fields, so every save presses OK; the result
        ' is the HTML of the page the post ends on, the filter list when the save succeeds.
        Return b.Submit(Values.Concat({"Button1=OK"}).ToArray())
    End Function

    ''' <summary>The stored conditions of a rule: field type, relation, value, must_q and enabled of each, by field type.</summary>
    Private Shared Function Conditions(ByVal RuleId As Object) As String()
        ' Each row becomes one space-separated string, so a blank field_value leaves two spaces
        ' together, as in "0 2  False False"; bit columns turn into "True" or "False" when
        ' concatenated.
        Dim r As New List(Of String)
        ' Ordering by field_type lets the tests compare the array position by position.
        Using c As New SqlClient.SqlConnection(Db.ConnectionString), cmd As New SqlClient.SqlCommand("select * from tblRuleInfo where rule_id=@p0 order by field_type", c)
            cmd.Parameters.AddWithValue("@p0", RuleId)
            c.Open()
            Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    r.Add(rd("field_type") & " " & rd("relation") & " " & rd("field_value") & " " & rd("must_q") & " " & rd("enabled"))
                End While
            End Using
        End Using
        Return r.ToArray()
    End Function

    ''' <summary>
    ''' The column name is pasted into the SQL text, so callers bracket reserved words such as
    ''' [return]; CStr turns bit columns into "True" or "False".
    ''' </summary>
    Private Shared Function RuleField(ByVal RuleId As Object, ByVal Column As String) As String
        Return CStr(Db.Run("select " & Column & " from tblRule where id=@p0", RuleId))
    End Function

    <Fact>
    Public Sub ConditionsAreStoredByFieldAndShownAgain()
        Dim email As String = Nothing
        Dim b As Browser = MailboxSettingsTests.NewUser(email)
        ' The form posts five conditions; each chk…Match box that is on should set must_q on its
        ' row, and chkReturn with its message fills the return action.
        Dim html As String = SaveRule(b, Nothing, "txtRuleName=Mixed", "chkEnabled=on", _
            "chkFromEnabled=on", "cboFromRel=2", "txtFromValue=Bob@X.test", "chkFromMatch=on", _
            "chkReceiverEnabled=on", "cboReceiverRel=1", "txtReceiverValue=list@", _
            "chkSubjectEnabled=on", "cboSubjectRel=4", "txtSubjectValue=Hi", _
            "chkAttachnameEnabled=on", "cboAttachNameRel=5", "txtAttachNameValue=.pdf", "chkAttachnameMatch=on", _
            "chkSizeEnabled=on", "cboSizeRel=7", "txtSizeValue=10", _
            "chkReturn=on", "txtReturnMessage=Not here")
        Assert.EndsWith("/mailbox/filter.aspx", b.Url)
        ' The rule's id comes from its edit link on the filter list the save redirected to; the
        ' link text is the rule name.
        Dim id As String = Regex.Match(html, "<a href=""filter_edit.aspx\?id=(\d+)"">Mixed</a>").Groups(1).Value
        Assert.NotEqual("", id)
        ' The stored field_type order is From 0, Receiver 1, Subject 2, Size 3, attachment name 4,
        ' so "3 7 10 True True" is the size row with relation 7 and value 10; it has must_q True
        ' although no size match box was posted.
        Assert.Equal({"0 2 Bob@X.test True True", "1 1 list@ False True", "2 4 Hi False True", "3 7 10 True True", "4 5 .pdf True True"}, Conditions(id))
        ' Only return was posted, so refuse and enable_saveto read back as False.
        Assert.Equal({"True", "Not here", "False", "False"}, {"[return]", "returnMessage", "refuse", "enable_saveto"}.Select(Function(c) RuleField(id, c)).ToArray())
        ' Reloading the editor checks that each relation, value and match box is shown again from
        ' the stored rows.
        html = b.Get("/mailbox/filter_edit.aspx?id=" & id)
        Assert.Equal({"2", "1", "4", "5", "7"}, {"cboFromRel", "cboReceiverRel", "cboSubjectRel", "cboAttachNameRel", "cboSizeRel"}.Select(Function(n) MailboxSettingsTests.Selected(html, n)).ToArray())
        Assert.Equal({"Bob@X.test", "list@", "Hi", ".pdf", "10"}, {"txtFromValue", "txtReceiverValue", "txtSubjectValue", "txtAttachNameValue", "txtSizeValue"}.Select(Function(n) MailboxSettingsTests.Text(html, n)).ToArray())
        Assert.True(MailboxSettingsTests.Checked(html, "chkFromMatch") And Not MailboxSettingsTests.Checked(html, "chkSubjectMatch") And MailboxSettingsTests.Checked(html, "chkReturn"))
        ' An edit replaces the conditions: the subject alone is left on.
        b.Submit("txtRuleName=Mixed", "chkEnabled=on", "txtFromValue=", "txtReceiverValue=", "chkSubjectEnabled=on", "cboSubjectRel=0", "txtSubjectValue=Hey", _
                 "txtAttachNameValue=", "txtSizeValue=", "chkRefuse=on", "Button1=OK")
        ' After the edit the subject row carries the new relation 0 and value "Hey"; the From,
        ' Receiver and attachment-name rows stay with empty values, their old relations, and
        ' must_q and enabled False, and no size row (field_type 3) is left.
        Assert.Equal({"0 2  False False", "1 1  False False", "2 0 Hey False True", "4 5  False False"}, Conditions(id))
        ' chkRefuse, posted this time, turns refuse on.
        Assert.Equal("True", RuleField(id, "refuse"))
    End Sub

    <Fact>
    Public Sub ActionsAreStoredAndRefusingDropsForwardAndSaveTo()
        Dim email As String = Nothing
        Dim b As Browser = MailboxSettingsTests.NewUser(email)
        Dim html As String = SaveRule(b, Nothing, "txtRuleName=Act", "chkEnabled=on", "chkSubjectEnabled=on", "txtSubjectValue=x", _
            "chkForwardEnabled=on", "txtForward=bob@example.org", "chkSaveForward=on", "chkSavetoEnabled=on", "cboSaveToFolder=-4", _
            "chkReplyEnabled=on", "txtReply=Thanks")
        ' The id is taken from the first edit link on the returned list, and the new user has only
        ' this rule.
        Dim id As String = Regex.Match(html, "filter_edit.aspx\?id=(\d+)").Groups(1).Value
        ' Each action column stores the posted value; save_to holds the folder number chosen, -4
        ' here.
        Assert.Equal({"True", "bob@example.org", "True", "True", "-4", "True", "Thanks", "False"}, _
                     {"enable_forward", "forward", "save_forward", "enable_saveto", "save_to", "enable_reply", "reply", "refuse"}.Select(Function(c) RuleField(id, c)).ToArray())
        ' This second save posts forward and save-to again, together with chkRefuse and without
        ' chkEnabled.
        SaveRule(b, id, "txtRuleName=Act", "chkSubjectEnabled=on", "txtSubjectValue=x", "chkForwardEnabled=on", "txtForward=bob@example.org", _
            "chkSavetoEnabled=on", "cboSaveToFolder=-4", "chkRefuse=on")
        ' With refuse on, the stored rule has forward and save-to switched off despite being
        ' posted, and enabled is False because its box was left out.
        Assert.Equal({"False", "False", "True", "False"}, {"enable_forward", "enable_saveto", "refuse", "enabled"}.Select(Function(c) RuleField(id, c)).ToArray())
    End Sub

    <Fact>
    Public Sub TheDomainsRuleLimitAndTheForwardRightAreChecked()
        Dim email As String = Nothing
        Dim b As Browser = MailboxSettingsTests.NewUser(email)
        ' Sets the domain's rule limit to 1, the domain being the address after its first four
        ' characters, so the first save below passes and the second is refused.
        Db.Run("update tblDomain set UserMaxRules=1 where [domain]=@p0", email.Substring(4))
        Dim rule As String() = {"txtRuleName=One", "chkSubjectEnabled=on", "txtSubjectValue=x", "chkRefuse=on"}
        SaveRule(b, Nothing, rule)
        Assert.EndsWith("/mailbox/filter.aspx", b.Url)
        SaveRule(b, Nothing, rule)
        ' The refusal message is the EDIT_FILTER_CHK_11 text with the limit, 1, put in its
        ' placeholder.
        Assert.Equal(String.Format(Browser.Text("English", "EDIT_FILTER_CHK_11"), 1), SignInTests.Message(b.Html))
        ' Removing the user's right to set forwarding makes the next save with forwarding fail.
        Db.Run("update tblUser set enable_setforward=0 where email=@p0", email)
        Dim id As Object = Db.Run("select id from tblRule where name='One' and u_id=(select id from tblUser where email=@p0)", email)
        SaveRule(b, id, "txtRuleName=One", "chkSubjectEnabled=on", "txtSubjectValue=x", "chkForwardEnabled=on", "txtForward=bob@example.org")
        ' The save is refused with NO_RIGHTS and enable_forward keeps its earlier False.
        Assert.Equal(Browser.Text("English", "NO_RIGHTS"), SignInTests.Message(b.Html))
        Assert.Equal("False", RuleField(id, "enable_forward"))
    End Sub

    <Fact>
    Public Sub DeliveryObeysARuleMadeInTheEditorWithItsCase()
        Dim email As String = Nothing
        Dim b As Browser = MailboxSettingsTests.NewUser(email)
        Dim sender As String = Db.NewMailbox("secret2")
        ' The subject condition has its match box on and the From condition does not; the From
        ' value is upper-cased so that it differs in case from the real sender.
        SaveRule(b, Nothing, "txtRuleName=Reports", "chkEnabled=on", "chkSubjectEnabled=on", "cboSubjectRel=0", "txtSubjectValue=Report", "chkSubjectMatch=on", _
            "chkFromEnabled=on", "cboFromRel=2", "txtFromValue=" & sender.ToUpper(), "chkSavetoEnabled=on", "cboSaveToFolder=-3")
        ' Both messages pass the From condition despite the case difference, but only the subject
        ' with the same case as "Report" satisfies the subject condition and is saved to folder
        ' -3.
        Mail.Send(sender, "secret2", email, "Monthly Report")
        Mail.Send(sender, "secret2", email, "monthly report")
        ' Mails returns "folder:subject" strings; the ordinal sort puts "-3:" before "0:" so the
        ' order of delivery does not matter.
        Assert.Equal({"-3:Monthly Report", "0:monthly report"}, Mail.Mails(email).OrderBy(Function(m) m, StringComparer.Ordinal).ToArray())
    End Sub
End Class
