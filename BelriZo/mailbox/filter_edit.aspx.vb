Imports BrisaTo
Imports BrisaTo.Filter
Imports BrisaTo.Fun
Imports System.Web.SessionState
Imports System.Web.UI.WebControls


Partial Class filter_edit
    Inherits PageBaseMailbox
    Implements IRequiresSessionState


#Region " Web 窗体设计器生成的代码 "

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
    ''' Captions, lists and stored values are filled only on the first request. Postbacks keep them
    ''' through view state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim edit As Boolean
        Dim ruleid As Long
        If Not IsPostBack Then
            lblTitle.Text = GetFieldValue("USER_FILTER")
            lblEditFilter1.Text = GetFieldValue("EDIT_FILER_1")
            lblEditFilter2.Text = GetFieldValue("EDIT_FILTER_2")
            btnReturn.Text = GetFieldValue("CANCEL")
            Button1.Text = GetFieldValue("OK")
            btnCancel.Text = GetFieldValue("CANCEL")
            lblName.Text = GetFieldValue("NAME")
            chkReturn.Text = GetFieldValue("return_mail")
            chkEnabled.Text = GetFieldValue("ENABLED")
            chkUseNext.Text = GetFieldValue("CONTINUE_NEXT")
            chkFromEnabled.Text = GetFieldValue("MAIL_FROM")
            chkReceiverEnabled.Text = GetFieldValue("MAIL_TO")
            chkSubjectEnabled.Text = GetFieldValue("MAIL_SUBJECT")
            chkAttachnameEnabled.Text = GetFieldValue("ATTACHMENT_NAME")
            chkSizeEnabled.Text = GetFieldValue("MAIL_SIZE")

            ' All four case-match boxes share one caption.
            chkFromMatch.Text = GetFieldValue("NOT_IGNORE_CASE")
            chkReceiverMatch.Text = chkFromMatch.Text
            chkSubjectMatch.Text = chkFromMatch.Text
            chkAttachnameMatch.Text = chkFromMatch.Text
            cboFromRel.Items.Clear()

            With cboFromRel
                .Items.Clear()
                ' Item values are RelationType members, and the casts in Button1_Click read them
                ' back. All four lists must keep the same values so a stored relation selects the
                ' right item.
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
            End With
            With Me.cboReceiverRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
            End With
            With Me.cboSubjectRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
            End With
            With Me.cboAttachNameRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), RuleInfo.RelationType.EndAs))
            End With
            chkRefuse.Text = GetFieldValue("REFUSE")
            chkForwardEnabled.Text = GetFieldValue("FORWARD_TO")
            chkSaveForward.Text = GetFieldValue("SAVE_FORWARD")
            chkSavetoEnabled.Text = GetFieldValue("SAVE_TO")
            chkReplyEnabled.Text = GetFieldValue("AUTO_REPLY")
            Me.RangeValidator1.Text = GetFieldValue("EDIT_FILER_CHK_1")
            Dim db As New LocalDataInterface

            'saveto folder
            With cboSaveToFolder
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INBOX"), SysFolders.Inbox))
                .Items.Add(New ListItem(GetFieldValue("DELETED"), SysFolders.Deleted))
                .Items.Add(New ListItem(GetFieldValue("TRASH"), SysFolders.Trash))
            End With
            ' The user's own folders come after the fixed entries 0, -3 and -4, and save_to holds
            ' either kind of value.
            Dim dt As DataTable = db.GetTable("select id,folder_name from tblUserFolder where u_id=" & UserID)
            For i As Integer = 0 To dt.Rows.Count - 1
                cboSaveToFolder.Items.Add(New ListItem(dt.Rows(i)("folder_name"), dt.Rows(i)("id")))
            Next
            dt.Dispose()

            ' Without an id the page creates a new rule, with edit False and ruleid 0.
            If Not Me.Request("id") Is Nothing And Me.Request("id") <> "" Then
                ruleid = Me.Request("id")
                ' The join yields one row per condition, with the rule columns repeated on each
                ' row. A rule with no condition rows, or one owned by another user, returns
                ' nothing and takes the ID_NOT_EXIST branch.
                dt = db.GetTable("select a.*,b.field_type,b.field_value,b.relation,b.enabled as enabled2,b.must_q from tblrule as a inner join tblRuleinfo as b on a.id=b.rule_id where a.id=" & ruleid & " and a.u_id=" & UserID)

                If dt.Rows.Count > 0 Then
                    edit = True
                    Dim i As Integer = 0
                    txtRuleName.Text = dt.Rows(0)("name")
                    chkEnabled.Checked = dt.Rows(0)("enabled")
                    chkUseNext.Checked = dt.Rows(0)("use_next")
                    chkRefuse.Checked = dt.Rows(0)("refuse")
                    chkSavetoEnabled.Checked = dt.Rows(0)("enable_saveto")
                    ' The fixed and user folders must already be in the list so the stored save_to
                    ' value can be matched to an item.
                    cboSaveToFolder.SelectedValue = dt.Rows(0)("save_to")
                    chkReplyEnabled.Checked = dt.Rows(0)("enable_reply")
                    chkSaveForward.Checked = dt.Rows(0)("save_forward")
                    chkForwardEnabled.Checked = dt.Rows(0)("enable_forward")
                    chkReturn.Checked = dt.Rows(0)("return")
                    txtForward.Text = CheckNull(dt.Rows(0)("forward"))
                    txtReply.Text = CheckNull(dt.Rows(0)("reply"))
                    txtReturnMessage.Text = CheckNull(dt.Rows(0)("returnMessage"))
                    ' This runs at least once, which is sound only because Rows.Count > 0 was
                    ' checked. A later row of the same field type overwrites the controls set by
                    ' an earlier one.
                    Do
                        Select Case CInt(dt.Rows(i)("field_type"))
                            Case RuleInfo.FieldTypes.From
                                chkFromEnabled.Checked = dt.Rows(i)("enabled2")
                                txtFromValue.Text = CheckNull(dt.Rows(i)("field_value"))
                                cboFromRel.SelectedValue = dt.Rows(i)("relation")
                                chkFromMatch.Checked = dt.Rows(i)("must_q")
                            Case RuleInfo.FieldTypes.attachname
                                chkAttachnameEnabled.Checked = dt.Rows(i)("enabled2")
                                txtAttachNameValue.Text = CheckNull(dt.Rows(i)("field_value"))
                                cboAttachNameRel.SelectedValue = dt.Rows(i)("relation")
                                chkAttachnameMatch.Checked = dt.Rows(i)("must_q")
                            Case RuleInfo.FieldTypes.Reciever
                                chkReceiverEnabled.Checked = dt.Rows(i)("enabled2")
                                txtReceiverValue.Text = CheckNull(dt.Rows(i)("field_value"))
                                cboReceiverRel.SelectedValue = dt.Rows(i)("relation")
                                chkReceiverMatch.Checked = dt.Rows(i)("must_q")
                            Case RuleInfo.FieldTypes.size
                                chkSizeEnabled.Checked = dt.Rows(i)("enabled2")
                                txtSizeValue.Text = CheckNull(dt.Rows(i)("field_value"))
                                cboSizeRel.SelectedValue = dt.Rows(i)("relation")
                            Case RuleInfo.FieldTypes.subject
                                chkSubjectEnabled.Checked = dt.Rows(i)("enabled2")
                                txtSubjectValue.Text = CheckNull(dt.Rows(i)("field_value"))
                                cboSubjectRel.SelectedValue = dt.Rows(i)("relation")
                                chkSubjectMatch.Checked = dt.Rows(i)("must_q")
                        End Select
                        ' Stops after the last row, so rows 0 to Count - 1 are each read once.
                        If i >= dt.Rows.Count - 1 Then Exit Do
                        i = i + 1
                    Loop
                Else
                    EndOut(GetFieldValue("ID_NOT_EXIST"))
                End If
                dt.Dispose()
            End If
            dt = Nothing

            db = Nothing
            ' The edit flag and rule id travel in view state to Button1_Click, which does not read
            ' the query string again.
            ViewState.Add("edit", edit)
            ViewState.Add("ruleid", ruleid)
        End If
    End Sub

    ''' <summary>
    ''' Builds the rule from the form, runs the checks in order, and applies the forwarding right
    ''' and the rule limit. It then writes the rule row, rewrites its condition rows and returns to
    ''' the list.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim db As LocalDataInterface
        Dim i As Integer
        Dim edit As Boolean
        Dim rule As New Rule
        rule.Name = txtRuleName.Text.Trim
        rule.UseNext = chkUseNext.Checked
        rule.EnableReply = chkReplyEnabled.Checked
        rule.EnableSaveTo = chkSavetoEnabled.Checked
        rule.EnableForward = chkForwardEnabled.Checked
        rule.Refuse = chkRefuse.Checked
        rule.Forward = txtForward.Text.Trim
        rule.SaveForward = chkSaveForward.Checked
        rule.SaveToFolder = cboSaveToFolder.SelectedValue
        rule.Reply = txtReply.Text.Trim
        rule.Return = chkReturn.Checked
        rule.ReturnMessage = txtReturnMessage.Text.Trim
        rule.Enabled = chkEnabled.Checked
        ' Only the first failing check in this chain gives its message.
        If rule.Name = "" Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_2")) '请输入名称
        ElseIf rule.EnableForward And rule.Forward = "" Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_3")) '请输入转发地址
        ElseIf rule.EnableReply And rule.Reply = "" Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_4")) '请输入自动回复的内容
        ElseIf rule.Forward.ToLower = Email.ToLower Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_5")) '不能指定转发给自己
        ElseIf rule.Forward <> "" And (Not IsEmail(rule.Forward)) Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_6")) '转发地址不正确，请输入正确的电子邮件格式
        ElseIf StrSize(rule.Reply) > 2000 Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_7")) '自动回复内容长度不能超过2000个字符
        End If
        Dim ri As RuleInfo
        Dim ruleid As Long
        Dim rulelist As New ArrayList
        ri = New RuleInfo()
        ri.Value = txtFromValue.Text.Trim
        ri.Enabled = chkFromEnabled.Checked
        ri.FieldType = RuleInfo.FieldTypes.From
        ri.Relation = CType(cboFromRel.SelectedValue, RuleInfo.RelationType)
        ' Ignore is the inverse of the match box, and must_q is stored as Not Ignore, so a checked
        ' box round-trips to a checked box on reload.
        ri.Ignore = Not chkFromMatch.Checked
        rulelist.Add(ri)
        ri = New RuleInfo()
        ri.Value = txtReceiverValue.Text.Trim
        ri.Enabled = chkReceiverEnabled.Checked
        ri.FieldType = RuleInfo.FieldTypes.Reciever
        ri.Relation = CType(cboReceiverRel.SelectedValue, RuleInfo.RelationType)
        ri.Ignore = Not chkReceiverMatch.Checked
        rulelist.Add(ri)
        ri = New RuleInfo()
        ri.Value = txtSubjectValue.Text.Trim
        ri.Enabled = chkSubjectEnabled.Checked
        ri.FieldType = RuleInfo.FieldTypes.subject
        ri.Relation = CType(cboSubjectRel.SelectedValue, RuleInfo.RelationType)
        ri.Ignore = Not chkSubjectMatch.Checked
        rulelist.Add(ri)
        ri = New RuleInfo()
        ri.Value = txtAttachNameValue.Text.Trim
        ri.Enabled = chkAttachnameEnabled.Checked
        ri.FieldType = RuleInfo.FieldTypes.attachname
        ri.Relation = CType(cboAttachNameRel.SelectedValue, RuleInfo.RelationType)
        ri.Ignore = Not chkAttachnameMatch.Checked
        rulelist.Add(ri)
        ri = New RuleInfo()
        ri.Value = txtSizeValue.Text.Trim
        ri.Enabled = chkSizeEnabled.Checked
        ' An empty size is an error only when the size test is enabled. An empty, disabled size is
        ' left out of rulelist, so no size row is stored.
        If (ri.Value = "" And ri.Enabled) Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_8")) '请填写大小
        ElseIf ri.Value <> "" Then
            If Not IsNumeric(ri.Value) Then
                EndOut(GetFieldValue("EDIT_FILTER_CHK_1")) '邮件大小设置不正确
            Else
                ri.FieldType = RuleInfo.FieldTypes.size
                ri.Relation = CType(Me.cboSizeRel.SelectedValue, RuleInfo.RelationType)
                ri.Ignore = Not chkFromMatch.Checked
                rulelist.Add(ri)
            End If
        End If
        ' Refuse switches off save-to and forward before saving, so a stored refusing rule never
        ' also forwards or saves. Refuse itself still counts as an action in the check below.
        If rule.Refuse = True Then
            rule.EnableSaveTo = False
            rule.EnableForward = False
        End If
        ' At least one condition must be enabled, and at least one action chosen.
        If Not chkFromEnabled.Checked And Not chkReceiverEnabled.Checked And Not chkAttachnameEnabled.Checked And Not chkSubjectEnabled.Checked And Not chkSizeEnabled.Checked Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_9")) '发件人，收件人,附件名,邮件主题,邮件大小至少要设置一个使用
        ElseIf Not rule.EnableForward And Not rule.Refuse And Not rule.Return And Not rule.EnableReply And Not rule.EnableSaveTo Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_10")) '请至少选择一种措施
        End If
        db = New LocalDataInterface
        ' The forwarding right is checked whenever an address is typed, even when forwarding is
        ' unticked or cleared by refuse, because the address is still stored.
        If rule.Forward <> "" Then
            If db.GetValue("select enable_setForward from tblUser where id=" & UserID) = False Then
                EndOut(GetFieldValue("NO_RIGHTS")) '抱歉,您没有使用该功能的授权
            End If
        End If
        ' This is set only on the first load, when the id matched a rule of this user.
        edit = ViewState("edit")

        If edit = True Then
            ruleid = ViewState("ruleid")
            ' Ownership is checked again at submit time, since the rule may have been removed
            ' after the page was loaded.
            If db.GetValue("select count(*) from tblRule where u_id=" & UserID & " and id=" & ruleid) = 0 Then
                EndOut(GetFieldValue("ID_NOT_EXIST")) '该ID不存在
            End If
            db.DalCommands.ExecuteNonQuery("Update [tblrule] Set [name]=@name,[enabled]=@enabled,[use_next]=@use_next,[refuse]=@refuse,[enable_forward]=@enable_forward,[forward]=@forward,[save_forward]=@save_forward,[save_to]=@save_to,[Enable_SaveTo]=@Enable_SaveTo,[reply]=@reply,[Enable_Reply]=@Enable_Reply,[return]=@return,returnMessage=@returnMessage where id=@rule_id and u_id=@u_id", CommandType.Text, New Pair("@u_id", UserID), New Pair("@name", rule.Name), New Pair("@enabled", rule.Enabled), New Pair("@use_next", rule.UseNext), New Pair("@refuse", rule.Refuse), New Pair("@enable_forward", rule.EnableForward), New Pair("@forward", rule.Forward), New Pair("@save_forward", rule.SaveForward), New Pair("@save_to", rule.SaveToFolder), New Pair("@Enable_SaveTo", rule.EnableSaveTo), New Pair("@reply", rule.Reply), New Pair("@Enable_Reply", rule.EnableReply), New Pair("@return", rule.Return), New Pair("@returnMessage", rule.ReturnMessage), New Pair("@rule_id", ruleid))
            ' All conditions of the rule are deleted here and written again from rulelist below,
            ' so an edit always replaces the whole set.
            db.DalCommands.ExecuteNonQuery("delete from tblRuleInfo where rule_id=" & ruleid)
        Else
            Dim userMaxRule As Long
            Dim domainMaxRule As Long
            userMaxRule = db.GetValue("select MaxRules from tblUser where id=" & UserID)
            domainMaxRule = db.GetValue("select UserMaxRules from tblDomain where domain='" & Replace(DomainName, "'", "''") & "'")
            ' A limit of -1 means no limit. The effective limit is the smaller of the user and
            ' domain limits, ignoring -1. For example, user -1 and domain 10 give 10, user 20 and
            ' domain 10 give 10, user 5 and domain -1 give 5, and both -1 leave no limit.
            If userMaxRule = -1 Then
                If domainMaxRule <> -1 Then
                    userMaxRule = domainMaxRule
                End If
            ElseIf domainMaxRule <> -1 And domainMaxRule < userMaxRule Then
                userMaxRule = domainMaxRule
            End If
            If userMaxRule <> -1 Then
                ' The count includes every rule of the user, so with a limit of 10 and 10 rules
                ' saved the eleventh is refused, and a limit of 0 refuses every new rule.
                If db.GetValue("select count(*) from tblRule where u_id=" & UserID) >= userMaxRule Then
                    EndOut(String.Format(GetFieldValue("EDIT_FILTER_CHK_11"), userMaxRule)) '抱歉,您最多只可以设置{0}个过滤器
                End If
            End If
            db.DalCommands.ExecuteNonQuery("Insert into [tblrule] ([u_id],[name],[enabled],[use_next],[refuse],[enable_forward],[forward],[save_forward],[save_to],[Enable_SaveTo],[reply],[Enable_Reply],[return],returnMessage) values(@u_id,@name,@enabled,@use_next,@refuse,@enable_forward,@forward,@save_forward,@save_to,@Enable_SaveTo,@reply,@Enable_Reply,@return,@returnMessage)", CommandType.Text, New Pair("@u_id", UserID), New Pair("@name", rule.Name), New Pair("@enabled", rule.Enabled), New Pair("@use_next", rule.UseNext), New Pair("@refuse", rule.Refuse), New Pair("@enable_forward", rule.EnableForward), New Pair("@forward", rule.Forward), New Pair("@save_forward", rule.SaveForward), New Pair("@save_to", rule.SaveToFolder), New Pair("@Enable_SaveTo", rule.EnableSaveTo), New Pair("@reply", rule.Reply), New Pair("@return", rule.Return), New Pair("@returnMessage", rule.ReturnMessage), New Pair("@Enable_Reply", rule.EnableReply))
            ' The user's highest rule id is taken as the id of the new rule.
            ruleid = db.GetValue("select top 1 id from tblRule where u_id=" & UserID & " order by id desc")
            ' The new rule's order_no starts equal to its id.
            db.DalCommands.ExecuteNonQuery("update tblRule set order_no=id where id=" & ruleid)
        End If
        ' Disabled conditions are stored too, with their text, so they come back filled in on the
        ' next edit. The size condition is in the list only when a numeric value was given.
        For i = 0 To rulelist.Count - 1
            ri = CType(rulelist.Item(i), RuleInfo)
            db.DalCommands.ExecuteNonQuery("Insert into [tblruleinfo] ([rule_id],[Field_type],[relation],[field_value],[must_q],[Enabled]) values(@rule_id,@Field_type,@relation,@field_value,@must_q,@Enabled)", CommandType.Text, New Pair("@rule_id", ruleid), New Pair("@Field_type", ri.FieldType), New Pair("@relation", ri.Relation), New Pair("@field_value", ri.Value), New Pair("@must_q", Not ri.Ignore), New Pair("@Enabled", ri.Enabled))
        Next
        rulelist = Nothing
        Response.Redirect("filter.aspx")
    End Sub


End Class
