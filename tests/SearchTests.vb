''' <summary>Searching one's own mail by subject, sender, sender name, date and size over the chosen folders.</summary>
Public Class SearchTests
    ''' <summary>Posts the search form with the given fields (the date is today unless given); returns the subjects found.</summary>
    Private Shared Function Search(ByVal b As Browser, ByVal ParamArray Values() As String) As String()
        ' The form is loaded fresh before each post, and the Search button field is always
        ' appended to whatever fields the caller passes.
        b.Get("/mailbox/Search.aspx")
        Dim html As String = b.Submit(Values.Concat({"Button1=Search"}).ToArray())
        ' Subjects are taken from the text of the read.aspx links, whose folder id may be
        ' negative. They are sorted ordinally so the expected arrays can be written in a fixed
        ' order: "Lunch plans", "Monthly report", "Old report", "Report 100% done".
        Return Regex.Matches(html, "<a href=""read.aspx\?folder=-?\d+&id=\d+"">([^<]*)</a>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub MailIsFoundByEachFieldOverTheChosenFolders()
        Dim email As String = Nothing
        Dim b As Browser = MailboxSettingsTests.NewUser(email)
        Dim bob As String = Db.NewMailbox("secret2"), other As String = Db.NewMailbox("secret3")
        ' The test user receives three messages this way: two from bob and one from the other
        ' mailbox.
        Mail.Send(bob, "secret2", email, "Monthly report")
        ' The 5000-character body makes this the only sent message that the size searches find,
        ' alongside the 100000-size row inserted below.
        Mail.Send(bob, "secret2", email, "Lunch plans", New String("x"c, 5000))
        Mail.Send(other, "secret3", email, "Report 100% done")
        ' This message goes to the other mailbox, so no search by the test user may ever return
        ' it.
        Mail.Send(bob, "secret2", other, "Not his report")
        Db.Run("update tblUser set user_name='Bob Smith' where email=@p0", bob)
        ' The sender name is set after sending, so searches by sender name see "Bob Smith" on
        ' bob's messages.
        Db.Run("update tblMail set from_name='Bob Smith' where from_address=@p0", bob)
        Dim uid As Object = Db.Run("select id from tblUser where email=@p0", email)
        ' This row sits in folder -3 with an old date, size 100000 and an empty sender name. It is
        ' found by subject and size searches but never by sender name.
        Db.Run("insert into tblMail3 (u_id, folder_id, title, from_name, from_address, size, create_date) values (@p0, -3, 'Old report', '', @p1, 100000, '2020-01-02')", uid, bob)
        ' All five folder ids are chosen, so the row in folder -3 is searched too.
        Dim all As String() = {"folder_id=0,-1,-2,-3,-4"}

        Assert.Equal({"Monthly report", "Old report", "Report 100% done"}, Search(b, all.Concat({"cboSubjectRel=0", "txtSubject=report"}).ToArray()))
        ' With folder 0 alone, the "Old report" row in folder -3 drops out.
        Assert.Equal({"Monthly report", "Report 100% done"}, Search(b, "folder_id=0", "cboSubjectRel=0", "txtSubject=report"))
        ' Following the result link for "Monthly report" must open that message.
        b.Get("/mailbox/" & Regex.Match(b.Html, "read.aspx\?folder=0&id=\d+(?="">Monthly report<)").Value)
        Assert.Contains("Monthly report", b.Html)
        Assert.Equal({"Report 100% done"}, Search(b, all.Concat({"cboSubjectRel=0", "txtSubject=100% d"}).ToArray()))
        ' Relation 1 with "report" leaves only the one subject lacking that word.
        Assert.Equal({"Lunch plans"}, Search(b, all.Concat({"cboSubjectRel=1", "txtSubject=report"}).ToArray()))
        Assert.Equal({"Report 100% done"}, Search(b, all.Concat({"cboSubjectRel=4", "txtSubject=Report 1"}).ToArray()))
        Assert.Equal({"Old report"}, Search(b, all.Concat({"cboSubjectRel=2", "txtSubject=Old report"}).ToArray()))
        ' Bob's address under relation 2 finds his three messages to this user, while relation 3
        ' finds only the other sender's.
        Assert.Equal({"Lunch plans", "Monthly report", "Old report"}, Search(b, all.Concat({"cboFromRel=2", "txtFrom=" & bob}).ToArray()))
        Assert.Equal({"Report 100% done"}, Search(b, all.Concat({"cboFromRel=3", "txtFrom=" & bob}).ToArray()))
        ' The trailing space in "Bob " still matches "Bob Smith", while the empty sender name of
        ' "Old report" does not.
        Assert.Equal({"Lunch plans", "Monthly report"}, Search(b, all.Concat({"cboFromNameRel=4", "txtFromName=Bob "}).ToArray()))
        Assert.Equal({"Lunch plans", "Old report"}, Search(b, all.Concat({"cboSizeRel=7", "txtSize=4"}).ToArray()))
        Assert.Equal({"Monthly report", "Report 100% done"}, Search(b, all.Concat({"cboSizeRel=6", "txtSize=4"}).ToArray()))
        Assert.Equal({"Old report"}, Search(b, all.Concat({"cboSizeRel=2", "txtSize=97"}).ToArray()))
        ' Tomorrow is used so that all four received messages, three dated today and one in 2020,
        ' fall before the chosen date.
        Dim tomorrow As Date = Today.AddDays(1)
        Dim onDate As String() = {"cboYear=" & tomorrow.Year, "cboMonth=" & tomorrow.Month, "cboDay=" & tomorrow.Day}
        Assert.Empty(Search(b, all.Concat(onDate).Concat({"cboDateRel=2"}).ToArray()))
        Assert.Equal(4, Search(b, all.Concat(onDate).Concat({"cboDateRel=6"}).ToArray()).Length)
        Assert.Empty(Search(b, all.Concat(onDate).Concat({"cboDateRel=7"}).ToArray()))
    End Sub
End Class
