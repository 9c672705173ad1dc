' Creates or edits one mail filter rule, stored as a row in tblSysRule plus condition rows in
' tblSysRuleInfo. On the first request, Page_Load fills every label and dropdown with localized
' text from GetFieldValue. When an id is in the query string, it also reads the rule joined with
' its conditions back into the controls. Page_Load leaves the edit flag and rule id in ViewState,
' and Button1_Click reads those two entries on postback, so the page must be loaded before the
' click can work. Button1_Click turns the controls into a Rule and a list of RuleInfo, validates
' them, and updates or inserts the rule row. It then rewrites the rule's conditions and redirects
' to filter.aspx.
Imports BrisaTo
Imports BrisaTo.Fun.[Global]
Imports System.ServiceProcess.ServiceController
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class filter_edit3
    Inherits PageBaseAdmin
    Private Const TBL_RULE As String = "tblSysRule"
    Private Const TBL_RULE_INFO As String = "tblSysRuleInfo"


#Region "网页代码"

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '该调用是 Web 窗体设计器所必需的。
        InitializeComponent()

        '在此处放置用户代码以初始化页面
    End Sub

#End Region

    ''' <summary>
    ''' All setup runs only on the first request. On postback the dropdown items and control values
    ''' come back through view state, and Button1_Click depends on that to read SelectedValue.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ''页面载入
        If Not Me.IsPostBack Then
            ' These keep their defaults (0 and False) for a new rule and are saved to ViewState at
            ' the end either way.
            Dim mlngRuleID As Int64
            Dim mblnIsEdit As Boolean
            Dim dt As DataTable
            ''标题
            Me.lblTitle.Text = Me.GetFieldValue("DOMAIN_FILTER") & " (" & Me.GetFieldValue("INBOUND") & ")"
            ''子标题
            Me.lblEditFilter1.Text = Me.GetFieldValue("EDIT_FILER_1")
            Me.lblEditFilter2.Text = Me.GetFieldValue("EDIT_FILTER_2")
            ''刷新列表和返回按钮
            Me.btnReturn.Text = Me.GetFieldValue("CANCEL")
            ''Button
            Me.Button1.Text = Me.GetFieldValue("OK")
            ''Cancel
            Me.btnCancel.Text = Me.GetFieldValue("CANCEL")
            ''名称，状态之类         
            Me.lblName.Text = Me.GetFieldValue("NAME")
            Me.chkReturn.Text = Me.GetFieldValue("RETURN_MAIL")
            Me.chkEnabled.Text = Me.GetFieldValue("ENABLED")
            Me.chkUseNext.Text = Me.GetFieldValue("CONTINUE_NEXT")
            Me.chkFromEnabled.Text = Me.GetFieldValue("MAIL_FROM")
            Me.chkReceiverEnabled.Text = Me.GetFieldValue("MAIL_TO")
            Me.chkSubjectEnabled.Text = Me.GetFieldValue("MAIL_SUBJECT")
            Me.chkAttachnameEnabled.Text = Me.GetFieldValue("ATTACHMENT_NAME")
            Me.chkSizeEnabled.Text = Me.GetFieldValue("MAIL_SIZE")
            Me.chkBodyTextEnabled.Text = Me.GetFieldValue("MAIL_BODY")
            Me.chkSenderEnabled.Text = Me.GetFieldValue("MAIL_SENDER")
            Me.chkFromMatch.Text = Me.GetFieldValue("NOT_IGNORE_CASE")

            ' The six text conditions share one case-sensitivity caption. The size condition has
            ' no such checkbox.
            Me.chkReceiverMatch.Text = Me.chkFromMatch.Text
            Me.chkSubjectMatch.Text = Me.chkFromMatch.Text
            Me.chkAttachnameMatch.Text = Me.chkFromMatch.Text
            Me.chkBodyTextMatch.Text = Me.chkFromMatch.Text
            Me.chkSenderMatch.Text = Me.chkFromMatch.Text

            ''条件，比如等于之类   
            Me.cboFromRel.Items.Clear()
            ' Each of the six relation dropdowns gets the same eight items in the same order. The
            ' display text is localized, and the value is a RelationType member implicitly
            ' converted to its numeric text. CInt in Button1_Click turns that text back into the
            ' number, and the stored relation column must match one of these values to be
            ' re-selected when editing.
            With Me.cboFromRel
                .Items.Clear()
                .Items.Add(New ListItem(Me.GetFieldValue("INCLUDE"), Filter.RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_INCLUDE"), Filter.RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(Me.GetFieldValue("EQUAL"), Filter.RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_EQUAL"), Filter.RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(Me.GetFieldValue("BEGIN_AS"), Filter.RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(Me.GetFieldValue("END_AS"), Filter.RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(Me.GetFieldValue("MATCH_REGEX"), Filter.RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_MATCH_REGEX"), Filter.RuleInfo.RelationType.IsNotRegex))
            End With

            With Me.cboReceiverRel
                .Items.Clear()
                .Items.Add(New ListItem(Me.GetFieldValue("INCLUDE"), Filter.RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_INCLUDE"), Filter.RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(Me.GetFieldValue("EQUAL"), Filter.RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_EQUAL"), Filter.RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(Me.GetFieldValue("BEGIN_AS"), Filter.RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(Me.GetFieldValue("END_AS"), Filter.RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(Me.GetFieldValue("MATCH_REGEX"), Filter.RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_MATCH_REGEX"), Filter.RuleInfo.RelationType.IsNotRegex))

            End With

            With Me.cboSubjectRel
                .Items.Clear()
                .Items.Add(New ListItem(Me.GetFieldValue("INCLUDE"), Filter.RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_INCLUDE"), Filter.RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(Me.GetFieldValue("EQUAL"), Filter.RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_EQUAL"), Filter.RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(Me.GetFieldValue("BEGIN_AS"), Filter.RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(Me.GetFieldValue("END_AS"), Filter.RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(Me.GetFieldValue("MATCH_REGEX"), Filter.RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_MATCH_REGEX"), Filter.RuleInfo.RelationType.IsNotRegex))
            End With

            With Me.cboAttachNameRel
                .Items.Clear()
                .Items.Add(New ListItem(Me.GetFieldValue("INCLUDE"), Filter.RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_INCLUDE"), Filter.RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(Me.GetFieldValue("EQUAL"), Filter.RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_EQUAL"), Filter.RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(Me.GetFieldValue("BEGIN_AS"), Filter.RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(Me.GetFieldValue("END_AS"), Filter.RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(Me.GetFieldValue("MATCH_REGEX"), Filter.RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_MATCH_REGEX"), Filter.RuleInfo.RelationType.IsNotRegex))
            End With

            With Me.cboBodyTextRel
                .Items.Clear()
                .Items.Add(New ListItem(Me.GetFieldValue("INCLUDE"), Filter.RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_INCLUDE"), Filter.RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(Me.GetFieldValue("EQUAL"), Filter.RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_EQUAL"), Filter.RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(Me.GetFieldValue("BEGIN_AS"), Filter.RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(Me.GetFieldValue("END_AS"), Filter.RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(Me.GetFieldValue("MATCH_REGEX"), Filter.RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_MATCH_REGEX"), Filter.RuleInfo.RelationType.IsNotRegex))
            End With

            With Me.cboSenderRel
                .Items.Clear()
                .Items.Add(New ListItem(Me.GetFieldValue("INCLUDE"), Filter.RuleInfo.RelationType.Include))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_INCLUDE"), Filter.RuleInfo.RelationType.UnInclude))
                .Items.Add(New ListItem(Me.GetFieldValue("EQUAL"), Filter.RuleInfo.RelationType.Equal))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_EQUAL"), Filter.RuleInfo.RelationType.UnEqual))
                .Items.Add(New ListItem(Me.GetFieldValue("BEGIN_AS"), Filter.RuleInfo.RelationType.BeginAs))
                .Items.Add(New ListItem(Me.GetFieldValue("END_AS"), Filter.RuleInfo.RelationType.EndAs))
                .Items.Add(New ListItem(Me.GetFieldValue("MATCH_REGEX"), Filter.RuleInfo.RelationType.IsRegex))
                .Items.Add(New ListItem(Me.GetFieldValue("NOT_MATCH_REGEX"), Filter.RuleInfo.RelationType.IsNotRegex))
            End With

            ''控制
            Me.chkRefuse.Text = Me.GetFieldValue("REFUSE")
            ' Captions for the action checkboxes: refuse, forward, keep a copy when forwarding,
            ' save to folder, and auto reply.
            Me.chkForwardEnabled.Text = Me.GetFieldValue("FORWARD_TO")
            Me.chkSaveForward.Text = Me.GetFieldValue("SAVE_FORWARD")
            Me.chkSavetoEnabled.Text = Me.GetFieldValue("SAVE_TO")
            Me.chkReplyEnabled.Text = Me.GetFieldValue("AUTO_REPLY")
            ' RangeValidator1 shows this localized message when its check fails.
            Me.RangeValidator1.Text = Me.GetFieldValue("EDIT_FILER_CHK_1")
            ' A single data interface serves every query in this handler and is dropped at the
            ' end.
            Dim mdc As New LocalDataInterface

            ''保存（文件夹）
            With Me.cboSaveToFolder
                .Items.Clear()
                ' The folder values come from SysFolders. A stored save_to must equal one of these
                ' three, because the edit path selects it by value.
                .Items.Add(New ListItem(Me.GetFieldValue("INBOX"), SysFolders.Inbox))
                .Items.Add(New ListItem(Me.GetFieldValue("DELETED"), SysFolders.Deleted))
                .Items.Add(New ListItem(Me.GetFieldValue("TRASH"), SysFolders.Trash))
            End With

            ''不是新增，修改的话.................
            If Not Request("id") Is Nothing And Request("id") <> "" Then
                ' The query-string text is implicitly converted to Int64, and text that is not a
                ' number raises a conversion error here.
                mlngRuleID = Request("id")
                ' The inner join returns one row per condition, and each row repeats the rule's
                ' own columns. The condition's enabled column is aliased as enabled2 so it does
                ' not collide with the rule's enabled. A rule with no condition rows returns
                ' nothing and is treated as missing below.
                dt = mdc.GetTable("select a.*,b.field_type,b.field_value,b.relation,b.enabled as enabled2,b.must_q from tblSysRule as a inner join tblSysRuleInfo as b on a.id=b.rule_id where a.id=" & mlngRuleID & "")

                ' Rule-level fields are the same on every joined row, so they are read once from
                ' row 0.
                If dt.Rows.Count > 0 Then ''首先读入基本信息

                    mblnIsEdit = True
                    Dim mintCount As Integer = 0

                    Me.chkInbound.Checked = dt.Rows(0).Item("inbound")
                    Me.txtRuleName.Text = dt.Rows(0)("name")
                    Me.chkEnabled.Checked = dt.Rows(0)("enabled")
                    Me.chkUseNext.Checked = dt.Rows(0)("use_next")
                    Me.chkRefuse.Checked = dt.Rows(0)("refuse")
                    ''涉及到的选项
                    Me.chkSavetoEnabled.Checked = dt.Rows(0)("enable_saveto")   ''是否启用保存...
                    ' Setting SelectedValue to a value missing from the three folder items raises
                    ' an error.
                    Me.cboSaveToFolder.SelectedValue = dt.Rows(0)("save_to")    ''保存到..
                    Me.chkReplyEnabled.Checked = dt.Rows(0)("enable_reply")     ''是否启用回复..
                    Me.chkSaveForward.Checked = dt.Rows(0)("save_forward")  ''是否启用保留原件...
                    Me.chkForwardEnabled.Checked = dt.Rows(0)("enable_forward")   ''是否发送到...
                    Me.chkReturn.Checked = dt.Rows(0)("RETURN")
                    ' Only the text columns go through Globals.CheckNull. The flag columns are
                    ' assigned to Checked directly.
                    Me.txtReturnMessage.Text = Globals.CheckNull(dt.Rows(0)("RETURNMESSAGE"))

                    Me.txtForward.Text = Globals.CheckNull(dt.Rows(0)("forward"))
                    Me.txtReply.Text = Globals.CheckNull(dt.Rows(0)("reply"))

                    ' Walks row indexes from 0 to Count - 1. Row 0 always exists here because
                    ' Count > 0 was checked. For example, 3 rows are visited as 0, 1 and 2, and
                    ' the loop exits after 2.
                    Do While True

                        ' Each row fills the control group for its field type. A type with no Case
                        ' is skipped, and if two rows share a type, the later row overwrites the
                        ' earlier one.
                        Select Case CInt(dt.Rows(mintCount).Item("field_type"))
                            Case Filter.RuleInfo.FieldTypes.From ''发件人......
                                Me.chkFromEnabled.Checked = dt.Rows(mintCount)("enabled2")
                                Me.txtFromValue.Text = Globals.CheckNull(dt.Rows(mintCount)("field_value"))
                                Me.cboFromRel.SelectedValue = dt.Rows(mintCount)("relation")
                                Me.chkFromMatch.Checked = dt.Rows(mintCount)("must_q")

                            Case Filter.RuleInfo.FieldTypes.AttachName ''附件名
                                Me.chkAttachnameEnabled.Checked = dt.Rows(mintCount)("enabled2")
                                Me.txtAttachNameValue.Text = Globals.CheckNull(dt.Rows(mintCount)("field_value"))
                                Me.cboAttachNameRel.SelectedValue = dt.Rows(mintCount)("relation")
                                Me.chkAttachnameMatch.Checked = dt.Rows(mintCount)("must_q")

                            Case Filter.RuleInfo.FieldTypes.Reciever ''收件人
                                Me.chkReceiverEnabled.Checked = dt.Rows(mintCount)("enabled2")
                                Me.txtReceiverValue.Text = Globals.CheckNull(dt.Rows(mintCount)("field_value"))
                                Me.cboReceiverRel.SelectedValue = dt.Rows(mintCount)("relation")
                                Me.chkReceiverMatch.Checked = dt.Rows(mintCount)("must_q")

                            ' The size condition has no case-sensitivity checkbox, so its must_q
                            ' value is not read back.
                            Case Filter.RuleInfo.FieldTypes.Size  ''大小                                  
                                Me.chkSizeEnabled.Checked = dt.Rows(mintCount)("enabled2")
                                Me.txtSizeValue.Text = Globals.CheckNull(dt.Rows(mintCount)("field_value"))
                                Me.cboSizeRel.SelectedValue = dt.Rows(mintCount)("relation")

                            Case Filter.RuleInfo.FieldTypes.Subject  ''主题
                                Me.chkSubjectEnabled.Checked = dt.Rows(mintCount)("enabled2")
                                Me.txtSubjectValue.Text = Globals.CheckNull(dt.Rows(mintCount)("field_value"))
                                Me.cboSubjectRel.SelectedValue = dt.Rows(mintCount)("relation")
                                Me.chkSubjectMatch.Checked = dt.Rows(mintCount)("must_q")

                            Case Filter.RuleInfo.FieldTypes.BodyText  ''内容文本
                                Me.chkBodyTextEnabled.Checked = dt.Rows(mintCount)("enabled2")
                                Me.txtBodyTextValue.Text = Globals.CheckNull(dt.Rows(mintCount)("field_value"))
                                Me.cboBodyTextRel.SelectedValue = dt.Rows(mintCount)("relation")
                                Me.chkBodyTextMatch.Checked = dt.Rows(mintCount)("must_q")

                            Case Filter.RuleInfo.FieldTypes.Sender ''发件人（sender）
                                Me.chkSenderEnabled.Checked = dt.Rows(mintCount)("enabled2")
                                Me.txtSenderValue.Text = Globals.CheckNull(dt.Rows(mintCount)("field_value"))
                                Me.cboSenderRel.SelectedValue = dt.Rows(mintCount)("relation")
                                Me.chkSenderMatch.Checked = dt.Rows(mintCount)("must_q")
                        End Select

                        ' Exits after the last row has been handled. Otherwise it advances to the
                        ' next row.
                        If mintCount >= dt.Rows.Count - 1 Then
                            Exit Do
                        Else
                            mintCount = mintCount + 1
                        End If
                    Loop
                Else
                    ' An id with no joined rows gets the localized "does not exist" message.
                    Globals.EndOut(Me.GetFieldValue("ID_NOT_EXIST"))

                End If
                dt.Dispose()

                ''当第一次导航进入，而不是回传的时候，重新读取已有的过滤规则信息并填入

            Else
                ' For a new rule, inbound starts checked unless the query string says inbound=0.
                ' For example, inbound=1 or no inbound parameter leaves it checked, while
                ' inbound=0 leaves it unchecked.
                If Request("inbound") Is Nothing Or Request("inbound") <> 0 Then
                    Me.chkInbound.Checked = True
                End If
            End If

            '释放资源
            dt = Nothing
            mdc = Nothing
            ' Button1_Click reads these two entries to choose between update and insert. A new
            ' rule stores False and 0.
            ViewState.Add("edit", mblnIsEdit)
            ViewState.Add("ruleid", mlngRuleID)

        End If
    End Sub

    ''' <summary>
    ''' Builds the rule and its conditions from the form, validates them, writes them to the
    ''' database, then returns to the filter list.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim mblnIsEdit As Boolean
        ''是否新增或者编辑
        Dim mdc As LocalDataInterface
        Dim mintItem As Integer
        Dim mrule As New BrisaTo.Filter.Rule
        Dim mruleinfo As BrisaTo.Filter.RuleInfo
        Dim mlngRuleID As Int64
        Dim mlstRuleInfo As New ArrayList


        ''读取基本参数
        mrule.Name = Me.txtRuleName.Text.Trim()
        mrule.UseNext = Me.chkUseNext.Checked
        mrule.EnableReply = Me.chkReplyEnabled.Checked
        mrule.EnableSaveTo = Me.chkSavetoEnabled.Checked
        mrule.EnableForward = Me.chkForwardEnabled.Checked
        mrule.Refuse = Me.chkRefuse.Checked
        mrule.Forward = Me.txtForward.Text.Trim()
        mrule.SaveForward = Me.chkSaveForward.Checked
        ' SelectedValue is folder text that is implicitly converted into the SaveToFolder
        ' property.
        mrule.SaveToFolder = Me.cboSaveToFolder.SelectedValue
        mrule.Reply = Me.txtReply.Text.Trim()
        mrule.Return = Me.chkReturn.Checked

        mrule.ReturnMessage = Me.txtReturnMessage.Text.Trim()
        mrule.Enabled = chkEnabled.Checked

        ''检查合法性
        If mrule.Name = "" Then
            ' The checks form one ElseIf chain, so only the first failing rule's message is passed
            ' to Globals.EndOut. The forward address is checked with IsEmail whenever it is
            ' non-empty, even if forwarding is off.
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_2")) '"请输入规则名称！"
        ElseIf mrule.EnableForward = True And mrule.Forward = "" Then
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_3")) '"请输入要转发到的邮件地址"
        ElseIf mrule.EnableReply = True And mrule.Reply = "" Then
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_4")) '"请输入回复内容"
        ElseIf mrule.Forward <> "" And Not IsEmail(mrule.Forward) Then
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_6")) '"请输入合法的邮件地址"
        ElseIf StrSize(mrule.Reply) > 2000 Then
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_7")) '"回复内容不得长于2000字符"
        End If

        ''读取详细条件
        mruleinfo = New BrisaTo.Filter.RuleInfo
        mruleinfo.Value = Me.txtFromValue.Text.Trim()
        mruleinfo.Enabled = Me.chkFromEnabled.Checked
        mruleinfo.FieldType = Filter.RuleInfo.FieldTypes.From
        mruleinfo.Relation = CInt(Me.cboFromRel.SelectedValue)
        mruleinfo.Ignore = Not Me.chkFromMatch.Checked
        mlstRuleInfo.Add(mruleinfo)

        mruleinfo = New BrisaTo.Filter.RuleInfo
        mruleinfo.Value = Me.txtReceiverValue.Text.Trim()
        mruleinfo.Enabled = Me.chkReceiverEnabled.Checked
        mruleinfo.FieldType = Filter.RuleInfo.FieldTypes.Reciever
        mruleinfo.Relation = CInt(Me.cboReceiverRel.SelectedValue)
        mruleinfo.Ignore = Not Me.chkReceiverMatch.Checked
        mlstRuleInfo.Add(mruleinfo)

        mruleinfo = New BrisaTo.Filter.RuleInfo
        mruleinfo.Value = Me.txtSubjectValue.Text.Trim()
        mruleinfo.Enabled = Me.chkSubjectEnabled.Checked
        mruleinfo.FieldType = Filter.RuleInfo.FieldTypes.Subject
        mruleinfo.Relation = CInt(Me.cboSubjectRel.SelectedValue)
        mruleinfo.Ignore = Not Me.chkSubjectMatch.Checked
        mlstRuleInfo.Add(mruleinfo)

        mruleinfo = New BrisaTo.Filter.RuleInfo
        mruleinfo.Value = Me.txtSenderValue.Text.Trim()
        mruleinfo.Enabled = Me.chkSenderEnabled.Checked
        mruleinfo.FieldType = Filter.RuleInfo.FieldTypes.Sender
        mruleinfo.Relation = CInt(Me.cboSenderRel.SelectedValue)
        mruleinfo.Ignore = Not Me.chkSenderMatch.Checked
        mlstRuleInfo.Add(mruleinfo)

        mruleinfo = New BrisaTo.Filter.RuleInfo
        mruleinfo.Value = Me.txtBodyTextValue.Text.Trim()
        mruleinfo.Enabled = Me.chkBodyTextEnabled.Checked
        mruleinfo.FieldType = Filter.RuleInfo.FieldTypes.BodyText
        mruleinfo.Relation = CInt(Me.cboBodyTextRel.SelectedValue)
        mruleinfo.Ignore = Not Me.chkBodyTextMatch.Checked
        mlstRuleInfo.Add(mruleinfo)

        mruleinfo = New BrisaTo.Filter.RuleInfo
        mruleinfo.Value = Me.txtAttachNameValue.Text.Trim()
        mruleinfo.Enabled = Me.chkAttachnameEnabled.Checked
        mruleinfo.FieldType = Filter.RuleInfo.FieldTypes.AttachName
        mruleinfo.Relation = CInt(Me.cboAttachNameRel.SelectedValue)
        mruleinfo.Ignore = Not Me.chkAttachnameMatch.Checked
        mlstRuleInfo.Add(mruleinfo)

        ' The size condition is only added when its value is non-empty and numeric. For example,
        ' enabled with "" gives the CHK_8 message, "abc" gives the CHK_1 message, "500" adds a row
        ' using cboSizeRel's relation, and disabled with "" adds nothing. A rule therefore stores
        ' six or seven condition rows.
        mruleinfo = New BrisaTo.Filter.RuleInfo
        mruleinfo.Value = Me.txtSizeValue.Text.Trim()
        mruleinfo.Enabled = Me.chkSizeEnabled.Checked
        If mruleinfo.Value = "" And mruleinfo.Enabled = True Then
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_8")) '"请输入比较的大小数值。"
        ElseIf mruleinfo.Value <> "" Then
            If Not IsNumeric(mruleinfo.Value) Then
                Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_1"))
            Else
                mruleinfo.FieldType = Filter.RuleInfo.FieldTypes.Size
                mruleinfo.Relation = CInt(Me.cboSizeRel.SelectedValue)
                mruleinfo.Ignore = Not Me.chkFromMatch.Checked
                mlstRuleInfo.Add(mruleinfo)
            End If
        End If

        ''就不检查条件是否完全了吧！？
        If mrule.Refuse Then
            ''拒收，就不用保存和转发了
            mrule.EnableSaveTo = False
            mrule.EnableForward = False

        End If

        ' At least one of the seven conditions must be checked.
        If Me.chkFromEnabled.Checked = False And Me.chkReceiverEnabled.Checked = False And Me.chkAttachnameEnabled.Checked = False And Me.chkSubjectEnabled.Checked = False And Me.chkSizeEnabled.Checked = False _
            And Me.chkBodyTextEnabled.Checked = False And Me.chkSenderEnabled.Checked = False Then
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_9"))
        ElseIf mrule.EnableForward = False And mrule.Refuse = False And mrule.Return = False And mrule.EnableReply = False And mrule.EnableSaveTo = False Then
            Globals.EndOut(Me.GetFieldValue("EDIT_FILTER_CHK_10"))
        End If

        ''开始保存==================================
        mdc = New LocalDataInterface
        ' ViewState returns an Object, which is implicitly converted back to Boolean here and to
        ' Int64 for the id below.
        mblnIsEdit = ViewState("edit")

        ' Editing confirms the row still exists, updates its columns, then deletes all its
        ' conditions so the loop below can insert the current set.
        If mblnIsEdit Then
            mlngRuleID = ViewState("ruleid")
            ''检查是否存在

            If mdc.GetValue("select count(*) from tblSysRule where id=" & mlngRuleID) = 0 Then
                Globals.EndOut(Me.GetFieldValue("ID_NOT_EXIST"))
            End If

            ''修改
            mdc.DalCommands.ExecuteNonQuery("Update tblSysRule Set " _
            & "[name]=@name,[enabled]=@enabled,[use_next]=@use_next,[refuse]=@refuse" _
            & ",[enable_forward]=@enable_forward,[forward]=@forward,[save_forward]=@save_forward" _
            & ",[save_to]=@save_to,[Enable_SaveTo]=@Enable_SaveTo,[reply]=@reply" _
            & ",[Enable_Reply]=@Enable_Reply,[inbound]=@inbound,[return]=@return" _
            & ",returnMessage=@returnMessage" _
            & " where id=@rule_id" _
            , CommandType.Text, New Pair("@name", mrule.Name) _
            , New Pair("@enabled", mrule.Enabled) _
            , New Pair("@use_next", mrule.UseNext) _
            , New Pair("@refuse", mrule.Refuse) _
            , New Pair("@enable_forward", mrule.EnableForward) _
            , New Pair("@forward", mrule.Forward) _
            , New Pair("@save_forward", mrule.SaveForward) _
            , New Pair("@save_to", mrule.SaveToFolder) _
            , New Pair("@Enable_SaveTo", mrule.EnableSaveTo) _
            , New Pair("@reply", mrule.Reply) _
            , New Pair("@Enable_Reply", mrule.EnableReply) _
            , New Pair("@inbound", Me.chkInbound.Checked) _
            , New Pair("@return", mrule.Return) _
            , New Pair("@returnMessage", mrule.ReturnMessage) _
            , New Pair("@rule_id", mlngRuleID))

            ''先删掉条件
            mdc.DalCommands.ExecuteNonQuery("delete from tblSysRuleInfo where rule_id=" & CStr(mlngRuleID))

        Else
            ''检查重名 没有检查重名
            ''新增
            mdc.DalCommands.ExecuteNonQuery("Insert into tblSysRule " _
            & "([name],[enabled],[use_next],[refuse],[enable_forward],[forward]" _
            & ",[save_forward],[save_to],[Enable_SaveTo],[reply]" _
            & ",[Enable_Reply],[inbound],[return],[returnMessage]) " _
            & "values(@name,@enabled,@use_next,@refuse,@enable_forward,@forward" _
            & ",@save_forward,@save_to,@Enable_SaveTo,@reply,@Enable_Reply" _
            & ",@inbound,@return,@returnMessage)" _
            , CommandType.Text, New Pair("@name", mrule.Name) _
            , New Pair("@enabled", mrule.Enabled) _
            , New Pair("@use_next", mrule.UseNext) _
            , New Pair("@refuse", mrule.Refuse) _
            , New Pair("@enable_forward", mrule.EnableForward) _
            , New Pair("@forward", mrule.Forward) _
            , New Pair("@save_forward", mrule.SaveForward) _
            , New Pair("@save_to", mrule.SaveToFolder) _
            , New Pair("@Enable_SaveTo", mrule.EnableSaveTo) _
            , New Pair("@reply", mrule.Reply) _
            , New Pair("@Enable_Reply", mrule.EnableReply) _
            , New Pair("@inbound", Me.chkInbound.Checked) _
            , New Pair("@return", mrule.Return) _
            , New Pair("@returnMessage", mrule.ReturnMessage))

            ''读取增加的id
            mlngRuleID = mdc.GetValue("select top 1 id from tblSysRule order by id desc")
            ' order_no is set equal to the new id. For example, a rule that gets id 42 gets
            ' order_no 42, which places it after rules created before it if order_no is the sort
            ' key.
            mdc.DalCommands.ExecuteNonQuery("update tblSysRule set order_no=id where id=" & mlngRuleID)

        End If

        ''增加条件
        For mintItem = 0 To mlstRuleInfo.Count() - 1
            mruleinfo = mlstRuleInfo(mintItem)
            ''增加
            mdc.DalCommands.ExecuteNonQuery("Insert into tblSysRuleInfo " _
            & "([rule_id],[Field_type],[relation],[field_value],[must_q],[Enabled]) values(" _
            & "@rule_id,@Field_type,@relation,@field_value,@must_q,@Enabled)" _
            , CommandType.Text, New Pair("@rule_id", mlngRuleID) _
            , New Pair("@Field_type", mruleinfo.FieldType) _
            , New Pair("@relation", mruleinfo.Relation) _
            , New Pair("@field_value", mruleinfo.Value) _
            , New Pair("@must_q", Not mruleinfo.Ignore) _
            , New Pair("@Enabled", mruleinfo.Enabled))

        Next
        mlstRuleInfo = Nothing

        ''返回前一页面
        Response.Redirect("filter.aspx?inbound=" & IIf(Me.chkInbound.Checked, 1, 0))
    End Sub


End Class
