' Lists the system mail filter rules for one direction, inbound or outbound, as HTML table rows,
' and handles the delete, move up and move down actions posted back from those rows. Page_Load
' first applies any posted action and then rebuilds the whole list from a join of rules with their
' condition rows. PrintRule turns each rule into one row whose links post the rule id back. The
' direction comes from the query string on first load and from chkInbound on postbacks, so the
' checkbox carries it between requests.
Imports BrisaTo.Filter
Public Class filter3
    Inherits BelriZo.PageBaseAdmin

#Region " Web Form 设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The listing query uses these two table names, while the delete and reorder statements write
    ''' the same names directly.
    ''' </summary>
    Private Const TBL_RULE As String = "tblSysRule"
    Private Const TBL_RULE_INFO As String = "tblSysRuleInfo"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here 
        Dim dal As LocalDataInterface
        dal = New LocalDataInterface()

        Dim condition As String
        Dim table As DataTable
        Dim enabled, inbound As Boolean
        Dim result As String
        Dim ruleid As Long
        Dim rulename As String
        Dim stopnext As Boolean


        If Me.IsPostBack Then
            Dim act As String = Request("act")
            ' On delete, the rule's condition rows are removed before the rule itself, so none are
            ' left pointing at a missing rule.
            If act = "del" Then
                ruleid = Request("id")
                If dal.GetValue("select count(*) from tblSysRule where id=" & ruleid) = 0 Then
                    Globals.EndOut(GetFieldValue("ID_NOT_EXIST"))
                Else
                    dal.DalCommands.ExecuteNonQuery("delete from tblSysRuleInfo where rule_id=" & ruleid)
                    dal.DalCommands.ExecuteNonQuery("delete from tblSysRule where id=" & ruleid)
                End If
            ElseIf act = "up" Or act = "down" Then
                ruleid = Request("id")
                ' An id with no rule row reports ID_NOT_EXIST through Globals.EndOut instead of
                ' reordering.
                table = dal.GetTable("select order_no from tblSysRule where id=" & ruleid)
                If table.Rows.Count = 0 Then
                    Globals.EndOut(GetFieldValue("ID_NOT_EXIST"))
                Else
                    Dim i, curOrder As Long
                    curOrder = table.Rows(0)("order_no")
                    ' Swaps order_no with the nearest neighbour of the same direction (inbound or
                    ' outbound), the next higher for "down" and the next lower for "up". For example, with orders 10, 20 and 30, moving the
                    ' rule at 20 down gives it 30 and the other rule 20. At either end nothing is
                    ' found and nothing changes.
                    table = dal.GetTable("select order_no,id from tblSysRule where order_no" & IIf(act = "down", ">", "<") & table.Rows(0)("order_no") & " and inbound=(select inbound from tblSysRule where id=" & ruleid & ") order by order_no " & IIf(act = "down", "asc", "desc"))
                    ' The neighbour takes this rule's old order number and this rule takes the
                    ' neighbour's, so the set of order numbers stays the same.
                    If table.Rows.Count > 0 Then
                        i = table.Rows(0)("order_no")
                        dal.DalCommands.ExecuteNonQuery("update tblSysRule set order_no=" & curOrder & " where id=" & table.Rows(0)("id"))
                        dal.DalCommands.ExecuteNonQuery("update tblSysRule set order_no=" & i & " where id=" & ruleid)
                    End If
                End If
            End If 'order
            ' Inbound is read after the action is applied, so the rebuilt list shows the direction
            ' the admin was viewing.
            inbound = Me.chkInbound.Checked
        Else
            ' Only the exact value "1" selects inbound; a missing or other value shows outbound
            ' rules.
            If Request("inbound") = "1" Then
                inbound = True
            Else
                inbound = False
            End If
            Me.chkInbound.Checked = inbound
            Me.lblTitle.Text = GetFieldValue("FILTER") & " (" & IIf(inbound, GetFieldValue("INBOUND"), GetFieldValue("OUTBOUND")) & ")"
            Me.lblIntro.Text = GetFieldValue("SYSTEM_FILTER_INTRO")

            Me.lblName.Text = GetFieldValue("NAME")
            Me.lblCondition.Text = GetFieldValue("CONDITION")
            Me.lblAction.Text = GetFieldValue("ACTION")
            Me.lblContinue.Text = GetFieldValue("CONTINUE")
            Me.lblEnabled.Text = GetFieldValue("ENABLED")

            Me.btnNew.Text = GetFieldValue("NEW")
            Me.btnReturn.Text = GetFieldValue("RETURN")
            ' Passes the localized delete prompt to client script as a hidden field.
            Me.ClientScript.RegisterHiddenField("_DEL_CONFIRM", GetFieldValue("DEL_CONFIRM"))
        End If

        ' The list is rebuilt on every request, so a delete or reorder shows at once. A ruleid of
        ' 0 means no rule has been started yet.
        Me.ltrRules.Text = ""
        ruleid = 0
        ' The inner join yields one row per condition of each rule. A rule with no condition rows
        ' therefore does not appear in the list.
        table = dal.GetTable("select a.*,b.field_type,b.field_value,b.relation,b.enabled as info_enabled,b.must_q from " & TBL_RULE & " as a inner join " & TBL_RULE_INFO & " as b on a.id=b.rule_id where a.inbound=" & IIf(inbound, "1", "0") & " order by a.order_no")
        For i As Integer = 0 To table.Rows.Count - 1
            ' Rows of one rule are grouped by watching for a change of id, which needs those rows
            ' to be adjacent in the order_no ordering. For example, with ids 5, 5, 7, the first
            ' row starts rule 5, the second adds a condition to it, the third prints rule 5 and
            ' starts rule 7, and rule 7 is printed after the loop.
            If ruleid <> table.Rows(i)("id") Then
                ' Condition and result are cleared only after a rule is printed, so each rule
                ' builds its text from empty.
                If ruleid > 0 Then
                    ltrRules.Text &= PrintRule(ruleid, rulename, condition, result, stopnext, enabled)
                    condition = ""
                    result = ""
                End If
                ruleid = table.Rows(i)("id")
                rulename = table.Rows(i)("name")
                stopnext = table.Rows(i)("use_next")
                enabled = table.Rows(i)("enabled")

                ' The action summary is built once per rule, from the first of its rows. Each
                ' enabled action after the first is separated by a line break.
                If table.Rows(i)("refuse") = True Then
                    result = "&nbsp;&nbsp;" & GetFieldValue("REFUSE")
                End If
                If table.Rows(i)("enable_reply") Then
                    result &= IIf(result = "", "", "<br>") & "&nbsp;&nbsp;" & GetFieldValue("AUTO_REPLY") & ": " & Server.HtmlEncode(table.Rows(i)("reply"))
                End If
                If table.Rows(i)("enable_forward") Then
                    result &= IIf(result = "", "", "<br>") & "&nbsp;&nbsp;" & GetFieldValue("FORWARD_TO") & ": " & Server.HtmlEncode(table.Rows(i)("forward") & "") & " (" & IIf(table.Rows(i)("save_forward"), GetFieldValue("SAVE"), GetFieldValue("NO_SAVE")) & ")"
                End If
                If table.Rows(i)("enable_saveto") Then
                    Dim saveto As String
                    ' Save-to value 0 shows the inbox, -3 the deleted folder and -4 the trash. Any
                    ' other value also shows the inbox.
                    If table.Rows(i)("save_to") = 0 Then
                        saveto = GetFieldValue("INBOX")
                    ElseIf table.Rows(i)("save_to") = -3 Then
                        saveto = GetFieldValue("DELETED")
                    ElseIf table.Rows(i)("save_to") = -4 Then
                        saveto = GetFieldValue("TRASH")
                    Else
                        saveto = GetFieldValue("INBOX")
                    End If
                    result &= IIf(result = "", "", "<br>") & "&nbsp;&nbsp;" & GetFieldValue("SAVE_TO") & ": " & saveto
                End If
            End If

            ' Disabled conditions are left out of the summary, so a rule whose conditions are all
            ' disabled shows an empty condition cell.
            If table.Rows(i)("info_enabled") Then
                Dim s1, s2, s3 As String
                Select Case CInt(table.Rows(i)("field_type"))
                    Case RuleInfo.FieldTypes.From : s1 = GetFieldValue("MAIL_FROM")
                    Case RuleInfo.FieldTypes.Reciever : s1 = GetFieldValue("MAIL_TO")
                    Case RuleInfo.FieldTypes.Size : s1 = GetFieldValue("MAIL_SIZE")
                    Case RuleInfo.FieldTypes.Subject : s1 = GetFieldValue("MAIL_SUBJECT")
                    Case RuleInfo.FieldTypes.AttachName : s1 = GetFieldValue("ATTACHMENT_NAME")
                    Case RuleInfo.FieldTypes.BodyText : s1 = GetFieldValue("MAIL_BODY")
                    Case RuleInfo.FieldTypes.Sender : s1 = GetFieldValue("MAIL_SENDER")
                    Case Else : s1 = GetFieldValue("INVALID_CONDITION")
                End Select
                Select Case CInt(table.Rows(i)("relation"))
                    Case RuleInfo.RelationType.BeginAs : s2 = GetFieldValue("BEGIN_AS")
                    Case RuleInfo.RelationType.EndAs : s2 = GetFieldValue("END_AS")
                    Case RuleInfo.RelationType.Equal : s2 = GetFieldValue("EQUAL")
                    Case RuleInfo.RelationType.Include : s2 = GetFieldValue("INCLUDE")
                    Case RuleInfo.RelationType.LessThan : s2 = GetFieldValue("LESS_THAN")
                    Case RuleInfo.RelationType.NotLessThan : s2 = GetFieldValue("NOT_LESS_THAN")
                    Case RuleInfo.RelationType.UnEqual : s2 = GetFieldValue("NOT_EQUAL")
                    Case RuleInfo.RelationType.UnInclude : s2 = GetFieldValue("NOT_INCLUDE")
                    Case RuleInfo.RelationType.IsRegex : s2 = GetFieldValue("MATCH_REGEX")
                    Case RuleInfo.RelationType.IsNotRegex : s2 = GetFieldValue("NOT_MATCH_REGEX")
                    Case Else : s2 = GetFieldValue("INVALID_RELATION")
                End Select
                s3 = Server.HtmlEncode(table.Rows(i)("field_value"))
                ' The first condition is only indented, and later ones start a new line with
                ' "AND". For example, two conditions give "&nbsp;&nbsp;From Include
                ' x<br>&nbsp;&nbsp;AND Subject Equal y".
                condition = condition & IIf(Not condition = "", "<br>&nbsp;&nbsp;" & GetFieldValue("AND") & " ", "&nbsp;&nbsp;") & s1 & " " & s2 & " " & s3
                Select Case CInt(table.Rows(i)("field_type"))
                    Case RuleInfo.FieldTypes.From, RuleInfo.FieldTypes.Reciever, RuleInfo.FieldTypes.Subject
                        ' For sender, receiver and subject conditions, the must_q flag decides the
                        ' case note. When it is false, the note is prefixed with the NOT label.
                        condition = condition & " (" & IIf(table.Rows(i)("must_q"), "", GetFieldValue("NOT") & " ") & GetFieldValue("NOT_IGNORE_CASE") & ")"
                    Case RuleInfo.FieldTypes.Size
                        ' Size conditions are shown with a "K" unit after the value.
                        condition &= "K"
                    Case Else

                End Select
            End If
        Next
        ' Prints the last rule, which the loop does not reach because no later id change triggers
        ' it.
        If ruleid > 0 Then
            ltrRules.Text &= PrintRule(ruleid, rulename, condition, result, stopnext, enabled)
        End If
        table.Dispose()
        dal = Nothing
    End Sub

    ''' <summary>
    ''' Condition and Result are inserted as given because their pieces were already HTML-encoded or
    ''' built from localized labels. The rule name is encoded here.
    ''' </summary>
    Private Function PrintRule(ByVal ruleID As Long, ByVal ruleName As String, ByVal Condition As String, ByVal Result As String, ByVal useNext As Boolean, ByVal Enabled As Boolean)
        Dim s As String
        ' Placeholder {5} is the rule id, used by the delete, edit, down and up links. Delete,
        ' down and up post the id back with the act value this page handles.
        s = "<tr><td>{0}</td><td>{1}</td><td>{2}</td><td align=""center"">{3}</td><td align=""center"">{4}</td><TD align=""center""><a href=# onclick='post({5},""del"");'><img src=../images/menu/del.gif border=0 alt=""" & GetFieldValue("DELETE") & """></a>&nbsp;<a href=# onclick='edit(""{5}"");'><img src=../images/menu/edit.gif border=0 alt=""" & GetFieldValue("EDIT") & """></a>&nbsp;<a href=# onclick='post({5},""down"");'><img src=../images/menu/down.gif border=0 alt=""" & GetFieldValue("MOVE_DOWN") & """></a>&nbsp;<a href=# onclick='post({5},""up"");'><img src=../images/menu/up.gif border=0 alt=""" & GetFieldValue("MOVE_UP") & """></a></TD></tr>"
        ' The Enabled column shows NO when the rule is disabled. The column at {4} shows YES when
        ' use_next is set.
        Return String.Format(s, Server.HtmlEncode(ruleName), Condition, Result, IIf(Not Enabled, GetFieldValue("NO"), GetFieldValue("YES")), IIf(useNext, GetFieldValue("YES"), GetFieldValue("NO")), ruleID)
    End Function

    ''' <summary>
    ''' The new-rule target depends on the direction selected in the checkbox, so a new rule is
    ''' created for the direction being viewed.
    ''' </summary>
    Protected Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        If chkInbound.Checked Then
            Me.Response.Redirect("Filter_edit.aspx")
        Else
            Me.Response.Redirect("Filter_edit2.aspx?inbound=0")
        End If
    End Sub

End Class
