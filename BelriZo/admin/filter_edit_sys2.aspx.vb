Imports BrisaTo.Fun.[Global]
Imports BrisaTo.Filter
Imports System.Data.SqlClient
Partial Class filter_edit_sys2
    Inherits PageBaseAdmin
    Implements System.Web.SessionState.IRequiresSessionState
    Private Const TBL_RULE As String = "tblSysRule"
    Private Const TBL_RULE_INFO As String = "tblSysRuleInfo"

#Region " Web 窗体设计器生成的代码 "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Fills the captions and relation lists on first load. With an "id" query value it then loads
    ''' that rule and its conditions; otherwise it prepares a new rule. The edit flag and rule id go
    ''' to ViewState for the save handler.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not Me.IsPostBack Then
            Me.chkInbound.Checked = False
            Me.lblTitle.Text = GetFieldValue("DOMAIN_FILTER") & " (" & GetFieldValue("OUTBOUND") & ")"
            Me.lblEditFilter1.Text = GetFieldValue("EDIT_FILER_1")
            Me.lblEditFilter2.Text = GetFieldValue("EDIT_FILTER_2")
            Me.btnReturn.Text = GetFieldValue("CANCEL")
            Me.Button1.Text = GetFieldValue("OK")
            Me.btnCancel.Text = GetFieldValue("CANCEL")

            Me.lblName.Text = GetFieldValue("NAME")
            Me.chkEnabled.Text = GetFieldValue("ENABLED")
            Me.chkUseNext.Text = GetFieldValue("CONTINUE_NEXT")
            Me.chkFromEnabled.Text = GetFieldValue("MAIL_FROM")
            Me.chkReceiverEnabled.Text = GetFieldValue("MAIL_TO")
            Me.chkSubjectEnabled.Text = GetFieldValue("MAIL_SUBJECT")
            Me.chkAttachnameEnabled.Text = GetFieldValue("ATTACHMENT_NAME")
            Me.chkSizeEnabled.Text = GetFieldValue("MAIL_SIZE")
            Me.chkBodyTextEnabled.Text = GetFieldValue("MAIL_BODY")
            Me.chkSenderEnabled.Text = GetFieldValue("MAIL_SENDER")

            ' All six match checkboxes share one caption. Checked means case matters and is stored
            ' as must_q.
            Me.chkFromMatch.Text = GetFieldValue("NOT_IGNORE_CASE")
            Me.chkReceiverMatch.Text = Me.chkFromMatch.Text
            Me.chkSubjectMatch.Text = Me.chkFromMatch.Text
            Me.chkAttachnameMatch.Text = Me.chkFromMatch.Text
            Me.chkBodyTextMatch.Text = Me.chkFromMatch.Text
            Me.chkSenderMatch.Text = Me.chkFromMatch.Text

            ' Each relation list holds the RelationType values in the same order. The relation
            ' read from the database is assigned to SelectedValue, so it must equal one of these
            ' item values or the assignment fails.
            Me.cboFromRel.Items.Clear()
            With Me.cboFromRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), RuleInfo.RelationType.IsNotRegex))
            End With
            With Me.cboReceiverRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), RuleInfo.RelationType.IsNotRegex))
            End With
            With Me.cboSubjectRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), RuleInfo.RelationType.IsNotRegex))
            End With
            With Me.cboAttachNameRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), RuleInfo.RelationType.IsNotRegex))
            End With
            With Me.cboBodyTextRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), RuleInfo.RelationType.IsNotRegex))
            End With
            With Me.cboSenderRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), RuleInfo.RelationType.IsNotRegex))
            End With

            Me.chkRefuse.Text = GetFieldValue("REFUSE")
            Me.chkForwardEnabled.Text = GetFieldValue("FORWARD_TO")
            Me.chkSaveForward.Text = GetFieldValue("CONTINUE_SEND")
            Me.chkBounce.Text = GetFieldValue("BOUNCE")
            Me.RangeValidator1.Text = GetFieldValue("EDIT_FILER_CHK_1")
            Dim isEditRule As Boolean
            Dim ruleID As Long

            Dim dt As DataTable
            Dim dao As New LocalDataInterface
            ' Both null and empty "id" take the new-rule branch.
            If Not Me.Request("id") Is Nothing And Me.Request("id") <> "" Then
                ' The id is converted to Long here. A non-numeric id fails before any query runs.
                ruleID = Me.Request("id")
                ' The inner join returns one row per condition, with the rule columns repeated on
                ' each row. A rule with no tblSysRuleInfo rows returns nothing and is reported as
                ' not existing.
                dt = dao.GetTable("select a.*,b.field_type,b.field_value,b.relation,b.enabled as enabled2,b.must_q from tblSysRule as a inner join tblSysRuleInfo as b on a.id=b.rule_id where a.id=" & ruleID & "")

                If dt.Rows.Count > 0 Then
                    isEditRule = True
                    With dt
                        Dim i As Integer = 0
                        ' Rule-level settings are read once from the first row, since every row
                        ' carries the same values.
                        Me.chkInbound.Checked = CBool(.Rows(0).Item("inbound"))
                        Me.txtRuleName.Text = .Rows(0).Item("name")
                        Me.chkEnabled.Checked = .Rows(0).Item("enabled")

                        Me.chkUseNext.Checked = .Rows(0).Item("use_next")
                        Me.chkRefuse.Checked = .Rows(0).Item("refuse")
                        Me.chkSend.Checked = .Rows(0).Item("send")
                        Me.chkBounce.Checked = .Rows(0).Item("bounce")
                        Me.chkSaveForward.Checked = .Rows(0).Item("save_forward")
                        Me.chkForwardEnabled.Checked = .Rows(0).Item("enable_forward")
                        Me.txtForward.Text = CheckNull(.Rows(0).Item("forward"))
' Walks every returned row, one condition each, selected by field_type. The codes match those
' written in Button1_Click: 0 from, 1 receiver, 2 subject, 3 size, 4 attachment name, 5 sender, 6
' body. Unknown codes are skipped. A later row with the same code overwrites the earlier one.
RePoint:
                        Select Case CInt(.Rows(i).Item("field_type"))
                            Case RuleInfo.FieldTypes.From 'fromrule
                                Me.chkFromEnabled.Checked = CBool(.Rows(i).Item("enabled2"))
                                Me.txtFromValue.Text = CheckNull(.Rows(i).Item("field_value"))
                                Me.cboFromRel.SelectedValue = .Rows(i).Item("relation")
                                Me.chkFromMatch.Checked = CBool(.Rows(i).Item("must_q"))
                            Case RuleInfo.FieldTypes.AttachName 'attchmentname
                                Me.chkAttachnameEnabled.Checked = CBool(.Rows(i).Item("enabled2"))
                                Me.txtAttachNameValue.Text = CheckNull(.Rows(i).Item("field_value"))
                                Me.cboAttachNameRel.SelectedValue = .Rows(i).Item("relation")
                                Me.chkAttachnameMatch.Checked = CBool(.Rows(i).Item("must_q"))
                            Case RuleInfo.FieldTypes.Reciever 'receiver 
                                Me.chkReceiverEnabled.Checked = CBool(.Rows(i).Item("enabled2"))
                                Me.txtReceiverValue.Text = CheckNull(.Rows(i).Item("field_value"))
                                Me.cboReceiverRel.SelectedValue = .Rows(i).Item("relation")
                                Me.chkReceiverMatch.Checked = CBool(.Rows(i).Item("must_q"))
                            Case RuleInfo.FieldTypes.Size 'size
                                Me.chkSizeEnabled.Checked = CBool(.Rows(i).Item("enabled2"))
                                Me.txtSizeValue.Text = CheckNull(.Rows(i).Item("field_value"))
                                ' Size has no match checkbox, so must_q is not read for it.
                                Me.cboSizeRel.SelectedValue = .Rows(i).Item("relation")
                            Case RuleInfo.FieldTypes.Subject 'subject
                                Me.chkSubjectEnabled.Checked = CBool(.Rows(i).Item("enabled2"))
                                Me.txtSubjectValue.Text = CheckNull(.Rows(i).Item("field_value"))
                                Me.cboSubjectRel.SelectedValue = .Rows(i).Item("relation")
                                Me.chkSubjectMatch.Checked = CBool(.Rows(i).Item("must_q"))
                            Case RuleInfo.FieldTypes.BodyText '"正文"
                                'bodytext
                                Me.chkBodyTextEnabled.Checked = CBool(.Rows(i).Item("enabled2"))
                                Me.txtBodyTextValue.Text = CheckNull(.Rows(i).Item("field_value"))
                                Me.cboBodyTextRel.SelectedValue = .Rows(i).Item("relation")
                                Me.chkBodyTextMatch.Checked = CBool(.Rows(i).Item("must_q"))
                            Case RuleInfo.FieldTypes.Sender 'sender
                                Me.chkSenderEnabled.Checked = CBool(.Rows(i).Item("enabled2"))
                                Me.txtSenderValue.Text = CheckNull(.Rows(i).Item("field_value"))
                                Me.cboSenderRel.SelectedValue = .Rows(i).Item("relation")
                                Me.chkSenderMatch.Checked = CBool(.Rows(i).Item("must_q"))
                        End Select
                        ' Repeats until the last row index, Rows.Count - 1, has been handled.
                        ' Three rows run with i = 0, 1 and 2.
                        If i < .Rows.Count - 1 = True Then
                            i = i + 1
                            GoTo RePoint
                        End If
                    End With
                Else
                    EndOut(Me.GetFieldValue("ID_NOT_EXIST"))
                End If
                dt.Dispose()
            Else
                ' A new rule defaults to inbound unless "inbound" is present and equals 0.
                If Me.Request("inbound") Is Nothing Or Me.Request("inbound") <> 0 Then
                    Me.chkInbound.Checked = True
                End If
            End If
            dt = Nothing
            dao = Nothing
            ' Both keys are written even for a new rule, with edit False and rule id 0. This way
            ' the click handler always finds them.
            Me.ViewState.Add("edit", isEditRule)
            Me.ViewState.Add("ruleid", ruleID)
        End If

    End Sub

    ''' <summary>
    ''' Validates the form, then either updates the rule or inserts a new one. It replaces all
    ''' condition rows and returns to the list page.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim newRule As New BrisaTo.Filter.Rule

        newRule.Name = Me.txtRuleName.Text.Trim
        newRule.UseNext = Me.chkUseNext.Checked
        ' The reply flag always mirrors the bounce option.
        newRule.EnableReply = Me.chkBounce.Checked
        newRule.EnableForward = Me.chkForwardEnabled.Checked
        newRule.Refuse = Me.chkRefuse.Checked
        newRule.Forward = Me.txtForward.Text.Trim
        newRule.SaveForward = Me.chkSaveForward.Checked
        newRule.Send = Me.chkSend.Checked
        newRule.Bounce = Me.chkBounce.Checked
        newRule.Enabled = Me.chkEnabled.Checked

        ' Checks run in order, and only the first failing one is reported. A forward address that
        ' is filled in must pass IsEmail even when forwarding is off.
        If newRule.Name = "" Then
            EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_2"))
        ElseIf newRule.EnableForward And newRule.Forward = "" Then
            EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_3"))
        ElseIf newRule.Forward <> "" And Not IsEmail(newRule.Forward) Then
            EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_6"))
        End If

        Dim info As New BrisaTo.Filter.RuleInfo
        Dim ruleid As Long
        Dim infoes As New ArrayList

        'From
        info.Value = Me.txtFromValue.Text.Trim
        info.Enabled = Me.chkFromEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.From
        info.Relation = Me.cboFromRel.SelectedValue
        ' Ignore is the inverse of the match checkbox. It is inverted again into must_q on insert,
        ' so the checkbox round-trips unchanged.
        info.Ignore = Not Me.chkFromMatch.Checked
        infoes.Add(info)

        'receiver
        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtReceiverValue.Text.Trim
        info.Enabled = Me.chkReceiverEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.Reciever
        info.Relation = Me.cboReceiverRel.SelectedValue
        info.Ignore = Not Me.chkReceiverMatch.Checked
        infoes.Add(info)

        'subject
        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtSubjectValue.Text.Trim
        info.Enabled = Me.chkSubjectEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.Subject
        info.Relation = Me.cboSubjectRel.SelectedValue
        info.Ignore = Not Me.chkSubjectMatch.Checked
        infoes.Add(info)

        'sender
        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtSenderValue.Text.Trim
        info.Enabled = Me.chkSenderEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.Sender
        info.Relation = Me.cboSenderRel.SelectedValue
        info.Ignore = Not Me.chkSenderMatch.Checked
        infoes.Add(info)

        'BodyText
        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtBodyTextValue.Text.Trim
        info.Enabled = Me.chkBodyTextEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.BodyText
        info.Relation = Me.cboBodyTextRel.SelectedValue
        info.Ignore = Not Me.chkBodyTextMatch.Checked
        infoes.Add(info)

        'AttchName
        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtAttachNameValue.Text.Trim
        info.Enabled = Me.chkAttachnameEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.AttachName
        info.Relation = Me.cboAttachNameRel.SelectedValue
        info.Ignore = Not Me.chkAttachnameMatch.Checked
        infoes.Add(info)

        'size
        info = New BrisaTo.Filter.RuleInfo

        ' The size condition is kept only when it has a numeric value. Enabled with an empty value
        ' is rejected. Disabled with an empty value stores no size row at all, so on reload the
        ' size fields keep their defaults.
        info.Value = Me.txtSizeValue.Text.Trim
        info.Enabled = Me.chkSizeEnabled.Checked
        If info.Value = "" And info.Enabled = True Then
            EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_8"))
        ElseIf info.Value <> "" Then
            If Not IsNumeric(info.Value) Then
                EndOut(GetFieldValue("EDIT_FILTER_CHK_1"))
            Else
                info.FieldType = RuleInfo.FieldTypes.Size
                info.Relation = Me.cboSizeRel.SelectedValue
                info.Ignore = Not Me.chkFromMatch.Checked
                infoes.Add(info)
            End If
        End If
        ' Refuse overrides forwarding, sending and save-to, whatever their checkboxes say. This
        ' runs after the forward address was validated, and that address text is still saved.
        If newRule.Refuse Then
            newRule.EnableSaveTo = False
            newRule.EnableForward = False
            newRule.Send = False
        End If

        ' At least one of the seven conditions must be enabled. Then
        ' at least one action must be chosen among forward, refuse, send and bounce.
        If Not Me.chkFromEnabled.Checked And Not Me.chkReceiverEnabled.Checked And Not Me.chkAttachnameEnabled.Checked And Not Me.chkSubjectEnabled.Checked And Not Me.chkSizeEnabled.Checked _
            And Not Me.chkBodyTextEnabled.Checked And Not Me.chkSenderEnabled.Checked Then
            EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_9"))
        ElseIf Not newRule.EnableForward And Not newRule.Refuse And Not newRule.Refuse And Not newRule.Send And Not newRule.Bounce Then
            EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_10"))
        End If
        Dim isEditRule As Boolean
        Dim dao As New LocalDataInterface
        ' Set in Page_Load on first load. It decides between update and insert.
        isEditRule = Me.ViewState("edit")
        If isEditRule Then
            ruleid = Me.ViewState("ruleid")
            ' Rechecks that the rule still exists, since it may have been removed after the page
            ' was loaded.
            If dao.GetValue("select count(*) from tblSysRule where id=" & ruleid) = 0 Then
                EndOut(GetFieldValue("ID_NOT_EXIST"))
            End If
            dao.DalCommands.ExecuteNonQuery("Update tblSysRule Set [name]=@name,[enabled]=@enabled,[use_next]=@use_next,[refuse]=@refuse,[enable_forward]=@enable_forward,[forward]=@forward,[save_forward]=@save_forward,[save_to]=@save_to,[Enable_SaveTo]=@Enable_SaveTo,[send]=@send,[bounce]=@bounce,[inbound]=@inbound where id=@rule_id", CommandType.Text, _
                                 New Pair("@name", newRule.Name), _
                                 New Pair("@enabled", newRule.Enabled), _
                                 New Pair("@use_next", newRule.UseNext), _
                                 New Pair("@refuse", newRule.Refuse), _
                                 New Pair("@enable_forward", newRule.EnableForward), _
                                 New Pair("@forward", newRule.Forward), _
                                 New Pair("@save_forward", newRule.SaveForward), _
                                 New Pair("@save_to", newRule.SaveToFolder), _
                                 New Pair("@Enable_SaveTo", newRule.EnableSaveTo), _
                                 New Pair("@bounce", newRule.Bounce), _
                                 New Pair("@send", newRule.Send), _
                                 New Pair("@inbound", Me.chkInbound.Checked), _
                                 New Pair("@rule_id", ruleid))
            ' Conditions are replaced, not merged. After this delete, the list built above becomes
            ' the rule's full condition set.
            dao.DalCommands.ExecuteNonQuery("delete from tblSysRuleInfo where rule_id=" & ruleid)
        Else
            dao.DalCommands.ExecuteNonQuery("Insert into tblSysRule ([name],[enabled],[use_next],[refuse],[enable_forward],[forward],[save_forward],[save_to],[Enable_SaveTo],[inbound],[send],[bounce]) values(@name,@enabled,@use_next,@refuse,@enable_forward,@forward,@save_forward,@save_to,@Enable_SaveTo,@inbound,@send,@bounce)", CommandType.Text, _
                  New Pair("@name", newRule.Name), _
                  New Pair("@enabled", newRule.Enabled), _
                  New Pair("@use_next", newRule.UseNext), _
                  New Pair("@refuse", newRule.Refuse), _
                  New Pair("@enable_forward", newRule.EnableForward), _
                  New Pair("@forward", newRule.Forward), _
                  New Pair("@save_forward", newRule.SaveForward), _
                  New Pair("@save_to", newRule.SaveToFolder), _
                  New Pair("@Enable_SaveTo", newRule.EnableSaveTo), _
                  New Pair("@bounce", newRule.Bounce), _
                  New Pair("@send", newRule.Send), _
                  New Pair("@inbound", Me.chkInbound.Checked))
            ' The new rule's id is taken as the highest id in the table.
            ruleid = dao.GetValue("select top 1 id from tblSysRule order by id desc")
            ' A new rule starts with an order number equal to its own id, so it gets a distinct
            ' value without reading the existing ones.
            dao.DalCommands.ExecuteNonQuery("update tblSysRule set order_no=id where id=" & ruleid)
        End If
        Dim i As Integer

        For i = 0 To infoes.Count - 1
            info = infoes.Item(i)
            ' must_q stores the match checkbox state, the inverse of Ignore. Page_Load reads it
            ' back into the checkbox directly.
            dao.DalCommands.ExecuteNonQuery("Insert into tblSysRuleInfo ([rule_id],[Field_type],[relation],[field_value],[must_q],[Enabled]) values(@rule_id,@Field_type,@relation,@field_value,@must_q,@Enabled)", CommandType.Text, _
                                  New Pair("@rule_id", ruleid), _
                                  New Pair("@Field_type", info.FieldType), _
                                  New Pair("@relation", info.Relation), _
                                  New Pair("@field_value", info.Value), _
                                  New Pair("@must_q", Not info.Ignore), _
                                  New Pair("@Enabled", info.Enabled))
        Next
        infoes = Nothing
        ' Returns to the list with inbound as 1 or 0, matching the rule just saved.
        Me.Response.Redirect("filter.aspx?inbound=" & IIf(Me.chkInbound.Checked, 1, 0))

    End Sub

End Class
