' Searches the signed-in user's mail by subject, sender address, sender name, receive date, size
' and folder, and lists the matching messages. On the first request, Page_Load fills the relation
' lists, the year, month and day lists, and one checked box per folder. On a postback, it reads
' those controls and the posted folder ids and builds one SQL query over tblMail and tblMail3.
' RelValue turns a text condition into a SQL comparison, using SQLKey to escape LIKE patterns.
' RangeValue turns the date and size conditions into comparisons with named parameters, which the
' query call binds.
Imports LocalDataInterface
Imports BrisaTo.Filter.RuleInfo

Partial Class mailbox_Search
    Inherits PageBaseMailbox

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The controls are filled only on the first request, so a postback keeps the user's
        ' choices for the search branch below to read.
        If Not IsPostBack Then
            With cboFromRel
                .Items.Clear()
                ' Each item's value is the numeric RelationType as text. The postback converts it
                ' back with CInt and passes it to RelValue.
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CStr(RelationType.Include)))     '包含
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CStr(RelationType.UnInclude)))     '不包含
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CStr(RelationType.Equal)))           '等于
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CStr(RelationType.UnEqual)))           '不等于
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CStr(RelationType.BeginAs)))           '开头是
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CStr(RelationType.EndAs)))                 '结尾是
            End With

            With cboFromNameRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CStr(RelationType.Include)))     '包含
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CStr(RelationType.UnInclude)))     '不包含
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CStr(RelationType.Equal)))           '等于
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CStr(RelationType.UnEqual)))           '不等于
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CStr(RelationType.BeginAs)))           '开头是
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CStr(RelationType.EndAs)))                 '结尾是
            End With

            With cboSubjectRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CStr(RelationType.Include)))     '包含
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CStr(RelationType.UnInclude)))     '不包含
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CStr(RelationType.Equal)))           '等于
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CStr(RelationType.UnEqual)))           '不等于
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CStr(RelationType.BeginAs)))           '开头是
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CStr(RelationType.EndAs)))                 '结尾是
            End With

            With cboDateRel
                .Items.Clear()
                ' The empty choice searches mail of any date.
                .Items.Add(New ListItem("", ""))
                ' Date and size offer only equal, less than and not less than, which RangeValue
                ' maps to range comparisons.
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CStr(RelationType.Equal)))
                .Items.Add(New ListItem(GetFieldValue("LESS_THAN"), CStr(RelationType.LessThan)))
                .Items.Add(New ListItem(GetFieldValue("NOT_LESS_THAN"), CStr(RelationType.NotLessThan)))
            End With

            With cboSizeRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CStr(RelationType.Equal)))
                .Items.Add(New ListItem(GetFieldValue("LESS_THAN"), CStr(RelationType.LessThan)))
                .Items.Add(New ListItem(GetFieldValue("NOT_LESS_THAN"), CStr(RelationType.NotLessThan)))
            End With

            With cboYear
                Dim i, m, d As Integer
                ' The year list runs from 2006 to five years after the current year, and the day
                ' list always holds 1 to 31 whatever month is chosen.
                For i = 2006 To Today.Year + 5
                    cboYear.Items.Add(CStr(i))
                Next

                For m = 1 To 12
                    cboMonth.Items.Add(CStr(m))
                Next

                For d = 1 To 31
                    cboDay.Items.Add(CStr(d))
                Next

                ' Today's date is preselected so the date condition has a sensible default.
                cboYear.SelectedValue = CStr(Today.Year)
                cboMonth.SelectedValue = CStr(Today.Month)
                cboDay.SelectedValue = CStr(Today.Day)
            End With

            Dim DB As New LocalDataInterface
            Dim dt As DataTable
            ' Only this user's own folders are listed, sorted by name. Each row's ID becomes a
            ' checkbox value.
            dt = DB.GetTable("select * from tblUserFolder where u_id=" & UserID & " order by folder_name")
            With ltrFolders
                Dim i As Integer
                ' The built-in folders use fixed ids 0, -1, -2, -3 and -4. All boxes share the
                ' name folder_id and start checked, so by default every folder is searched.
                .Text &= "<input type=checkbox name=folder_id value=0 checked>" & GetFieldValue("INBOX")
                .Text &= "&nbsp;&nbsp;<input type=checkbox name=folder_id value=-1 checked>" & GetFieldValue("DRAFT")
                .Text &= "&nbsp;&nbsp;<input type=checkbox name=folder_id value=-2 checked>" & GetFieldValue("OUTBOX")
                .Text &= "&nbsp;&nbsp;<input type=checkbox name=folder_id value=-3 checked>" & GetFieldValue("DELETED")
                .Text &= "&nbsp;&nbsp;<input type=checkbox name=folder_id value=-4 checked>" & GetFieldValue("TRASH")
                For i = 0 To dt.Rows.Count - 1
                    ' Folder names are HTML-encoded because they come from the database. The
                    ' numeric ID is written as is.
                    .Text &= "&nbsp;&nbsp;<input type=checkbox name=folder_id value=" & dt.Rows(i)("ID") & " checked>" & Server.HtmlEncode(Convert.ToString(dt.Rows(i)("FOLDER_NAME")))
                Next
            End With
            Button1.Text = GetFieldValue("QUERY")
        Else
            '有条件的搜索
            Dim sql As String = ""
            Dim Rel As RelationType
            Dim size As Long = 0
            Dim RevieDate As Date
            Rel = CType(CInt(cboSubjectRel.SelectedValue), RelationType)
            Try
                ' An impossible choice such as 2023/2/30 makes ParseExact throw. The catch then
                ' falls back to today, so the date condition never fails the search.
                RevieDate = Date.ParseExact(cboYear.SelectedValue & "/" & cboMonth.SelectedValue & "/" & cboDay.SelectedValue, "yyyy/M/d", Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                RevieDate = Today
            End Try

            Dim Subject, FromEmail, FromName, strSize As String
            Subject = txtSubject.Text
            FromEmail = txtFrom.Text
            FromName = txtFromName.Text
            ' If the size does not parse as a Long, size stays 0 but strSize is non-empty. The
            ' size condition is still added, with 0 kilobytes.
            strSize = txtSize.Text.Trim
            If strSize <> "" Then
                Try
                    size = Long.Parse(strSize)
                Catch ex As Exception

                End Try
            End If
            Dim Fd As String
            ' Checkboxes sharing one name post their checked values comma-joined, for example
            ' "0,-2,15".
            Fd = Request("folder_id")

            If Not BrisaTo.Fun.[Global].IsEmpty(Fd) Then
                Dim arr() As String
                arr = Split(Fd, ",")
                Fd = ""
                Dim i As Integer
                ' Only pieces that IsNumeric accepts are kept, so the list spliced into the IN
                ' clause holds just those values. The trailing comma is then cut off: "0,-2,15,"
                ' becomes "0,-2,15".
                For i = 0 To UBound(arr)
                    If IsNumeric(arr(i)) Then
                        Fd &= arr(i) & ","
                    End If
                Next
                If Fd <> "" Then
                    Fd = Fd.Substring(0, Fd.Length - 1)
                End If
            Else
                Fd = ""
            End If
            If Fd = "" Then
                ' With no folder left, the response ends with a message asking for at least one
                ' folder, and no query runs.
                EndOut("至少指定一个文件夹")
                Exit Sub
            End If
            ' Inbox mail is in tblMail and the other folders' mail in tblMail3.
            sql = "select * from (select * from tblMail union all select * from tblMail3) as a where u_id=" & UserID & " and folder_id in (" & Fd & ")"
            ' The names come in pairs: the field of the form, then its column. The value of each
            ' field is in the same place of values and its relation in rels.
            Dim query As String() = Split("subject,title,from,from_address,fromname,from_name", ",")
            Dim values() As String = {Subject, FromEmail, FromName}
            Dim rels() As String = {cboSubjectRel.SelectedValue, cboFromRel.SelectedValue, cboFromNameRel.SelectedValue}
            Dim sqlWhere As String = ""
            Dim j As Integer
            Dim v As String = ""
            ' j takes the values 0, 2 and 4. j \ 2 indexes values and rels, and query(j + 1) gives
            ' the column. For example, j = 2 pairs FromEmail and cboFromRel with [from_address].
            For j = 0 To UBound(query) Step 2     '  开始循环
                v = values(j \ 2)
                ' An empty text box adds no condition, so only filled fields narrow the search.
                If Not v Is Nothing And v <> "" Then
                    sqlWhere &= " and [" & query(j + 1) & "] " & RelValue(CInt(rels(j \ 2)), v)
                End If
            Next
            ' The date is compared by whole days and the size by whole kilobytes.
            If cboDateRel.SelectedValue <> "" Then sqlWhere &= " and " & RangeValue(CInt(cboDateRel.SelectedValue), "create_date", "date")
            ' RangeValue receives "[size]" already bracketed because it uses the column text
            ' unchanged.
            If strSize <> "" Then sqlWhere &= " and " & RangeValue(CInt(cboSizeRel.SelectedValue), "[size]", "size")
            ' All four parameters are always passed, even when the WHERE clause uses none of them.
            ' A date of 5 March gives @date0 = 5 March 00:00 and @date1 = 6 March 00:00. A size of
            ' 5 gives @size0 = 5120 and @size1 = 6144, so "equal" matches 5120 to 6143 bytes.
            Dim dt As DataTable = New LocalDataInterface().GetTable(sql & sqlWhere & " order by create_date desc", CommandType.Text, _
                New Pair("@date0", RevieDate), New Pair("@date1", RevieDate.AddDays(1)), New Pair("@size0", size * 1024), New Pair("@size1", (size + 1) * 1024))
            ' The first row shows the match count. Each later row links to read.aspx with the
            ' message's folder and id.
            ltrResult.Text = "<tr><td colspan=4>" & GetFieldValue("TOTAL") & ": " & dt.Rows.Count & "</td></tr>"
            For Each row As DataRow In dt.Rows
                ltrResult.Text &= "<tr><td>" & PrintDate(row("create_date")) & "</td><td>" & Server.HtmlEncode(CheckNull(row("from_name")) & " <" & CheckNull(row("from_address")) & ">") & _
                    "</td><td><a href=""read.aspx?folder=" & row("folder_id") & "&id=" & row("id") & """>" & Server.HtmlEncode(CheckNull(row("title"))) & "</a></td><td>" & FormatSize(row("size")) & "</td></tr>"
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rel is a RuleInfo relation: 0 contains, 1 does not contain, 2 equals, 3 does not equal,
    ''' 4 begins with and 5 ends with; any other value returns Nothing.
    ''' </summary>
    Private Function RelValue(ByVal Rel As Integer, ByVal Key As String) As String
        ' s is built before Key is escaped, so the equal and not-equal forms keep % and spaces as
        ' typed, with only quotes doubled.
        Dim s As String = "'" & Key.Replace("'", "''") & "'"
        Key = SQLKey(Key)
        Select Case Rel
            Case RelationType.Include
                ' The LIKE forms use the escaped Key. For example, "a b" with contains gives like
                ' '%a[ ]b%'.
                Return "like '%" & Key & "%'"
            Case RelationType.UnInclude
                Return "not like '%" & Key & "%'"
            Case RelationType.Equal
                Return "=" & s
            Case RelationType.UnEqual
                Return "<>" & s
            Case RelationType.BeginAs
                Return "like '" & Key & "%'"
            Case RelationType.EndAs
                Return "like '%" & Key & "'"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Rel 6 (less than) and 7 (not less than) compare the column with the start of a unit,
    ''' @Name0; any other value (2, equal) asks for the column within the unit, up to @Name1.
    ''' </summary>
    Private Function RangeValue(ByVal Rel As Integer, ByVal Column As String, ByVal Name As String) As String
        ' For date, not less than becomes create_date>=@date0, which includes the chosen day
        ' itself.
        Select Case Rel
            Case RelationType.LessThan
                Return Column & "<@" & Name & "0"
            Case RelationType.NotLessThan
                Return Column & ">=@" & Name & "0"
        End Select
        ' The half-open range [unit start, next unit start) is used, so a create_date with any
        ' time of day still counts as equal to its date.
        Return Column & ">=@" & Name & "0 and " & Column & "<@" & Name & "1"
    End Function


    ''' <summary>
    ''' Doubling single quotes keeps the key inside its quoted literal. Bracketing % and spaces
    ''' makes them match literally in a LIKE pattern, so "it's 5%" becomes "it''s[ ]5[%]".
    ''' </summary>
    Private Function SQLKey(ByVal s As String) As String
        ' Quotes are doubled first, and the later replacements add only brackets, so no step
        ' undoes another.
        s = s.Replace("'", "''")
        s = s.Replace("%", "[%]")
        s = s.Replace(" ", "[ ]")
        Return s
    End Function

    Protected Sub cboMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMonth.SelectedIndexChanged
    End Sub
End Class
