Imports System.Web.UI.WebControls
Imports BrisaTo.Fun
Imports BrisaTo
Imports BrisaTo.Filter

Public Class filter_edit2
    Inherits PageBaseDomain
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnReturn As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRuleName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUseNext As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblEditFilter1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkFromEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboFromRel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtFromValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkFromMatch As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkReceiverEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboReceiverRel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtReceiverValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkReceiverMatch As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSubjectEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboSubjectRel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtSubjectValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSubjectMatch As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSenderEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboSenderRel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtSenderValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSenderMatch As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkBodyTextEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboBodyTextRel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtBodyTextValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBodyTextMatch As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAttachnameEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboAttachNameRel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtAttachNameValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkAttachnameMatch As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSizeEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboSizeRel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtSizeValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RangeValidator1 As Global.System.Web.UI.WebControls.RangeValidator
    Protected WithEvents lblEditFilter2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkRefuse As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkReturn As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtReturnMessage As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkForwardEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtForward As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSaveForward As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSavetoEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboSaveToFolder As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkReplyEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtReply As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents chkInbound As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' The table names are joined into SQL text in both handlers, so they must stay plain
    ''' identifiers.
    ''' </summary>
    Const TBL_RULE As String = "tblDomainRule"
    Const TBL_RULE_INFO As String = "tblDomainRuleInfo"

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Typed access to the request's profile, cast to the default profile type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Typed access to the application object, cast to the site's global class.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此调用。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim m_isEdit As Boolean
        Dim m_ruleID As Long
        Dim lcDi As LocalDataInterface
        Dim ruleTable As DataTable
        ' Controls, lists and stored values are loaded only on the first request. On postback,
        ' ViewState keeps the user's edits instead of overwriting them.
        If Not IsPostBack Then
            '载入语言信息
            lblTitle.Text = GetFieldValue("DOMAIN_FILTER") & " (" & GetFieldValue(IIf(Request("inbound") = "0", "OUTBOUND", "INBOUND")) & ")"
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
            chkBodyTextEnabled.Text = GetFieldValue("MAIL_BODY")
            chkSenderEnabled.Text = GetFieldValue("MAIL_SENDER")

            ' Every match box shares the one "not ignore case" caption.
            chkFromMatch.Text = GetFieldValue("NOT_IGNORE_CASE")
            chkReceiverMatch.Text = chkFromMatch.Text
            chkSubjectMatch.Text = chkFromMatch.Text
            chkAttachnameMatch.Text = chkFromMatch.Text
            chkBodyTextMatch.Text = chkFromMatch.Text
            chkSenderMatch.Text = chkFromMatch.Text

            ' Each relation item stores the integer of RelationType as its value. This value is
            ' written to the relation column and cast back to RelationType on save, so the six
            ' lists must keep the same values.
            cboFromRel.Items.Clear()
            With cboFromRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CType(RuleInfo.RelationType.Include, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CType(RuleInfo.RelationType.UnInclude, Integer)))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CType(RuleInfo.RelationType.Equal, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CType(RuleInfo.RelationType.UnEqual, Integer)))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CType(RuleInfo.RelationType.BeginAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CType(RuleInfo.RelationType.EndAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), CType(RuleInfo.RelationType.IsRegex, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), CType(RuleInfo.RelationType.IsNotRegex, Integer)))
            End With
            With cboReceiverRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CType(RuleInfo.RelationType.Include, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CType(RuleInfo.RelationType.UnInclude, Integer)))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CType(RuleInfo.RelationType.Equal, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CType(RuleInfo.RelationType.UnEqual, Integer)))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CType(RuleInfo.RelationType.BeginAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CType(RuleInfo.RelationType.EndAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), CType(RuleInfo.RelationType.IsRegex, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), CType(RuleInfo.RelationType.IsNotRegex, Integer)))
            End With
            With cboSubjectRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CType(RuleInfo.RelationType.Include, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CType(RuleInfo.RelationType.UnInclude, Integer)))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CType(RuleInfo.RelationType.Equal, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CType(RuleInfo.RelationType.UnEqual, Integer)))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CType(RuleInfo.RelationType.BeginAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CType(RuleInfo.RelationType.EndAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), CType(RuleInfo.RelationType.IsRegex, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), CType(RuleInfo.RelationType.IsNotRegex, Integer)))
            End With
            With cboAttachNameRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CType(RuleInfo.RelationType.Include, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CType(RuleInfo.RelationType.UnInclude, Integer)))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CType(RuleInfo.RelationType.Equal, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CType(RuleInfo.RelationType.UnEqual, Integer)))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CType(RuleInfo.RelationType.BeginAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CType(RuleInfo.RelationType.EndAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), CType(RuleInfo.RelationType.IsRegex, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), CType(RuleInfo.RelationType.IsNotRegex, Integer)))
            End With
            With cboBodyTextRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CType(RuleInfo.RelationType.Include, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CType(RuleInfo.RelationType.UnInclude, Integer)))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CType(RuleInfo.RelationType.Equal, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CType(RuleInfo.RelationType.UnEqual, Integer)))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CType(RuleInfo.RelationType.BeginAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CType(RuleInfo.RelationType.EndAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), CType(RuleInfo.RelationType.IsRegex, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), CType(RuleInfo.RelationType.IsNotRegex, Integer)))
            End With
            With cboSenderRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("INCLUDE"), CType(RuleInfo.RelationType.Include, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_INCLUDE"), CType(RuleInfo.RelationType.UnInclude, Integer)))
                .Items.Add(New ListItem(GetFieldValue("EQUAL"), CType(RuleInfo.RelationType.Equal, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_EQUAL"), CType(RuleInfo.RelationType.UnEqual, Integer)))
                .Items.Add(New ListItem(GetFieldValue("BEGIN_AS"), CType(RuleInfo.RelationType.BeginAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("END_AS"), CType(RuleInfo.RelationType.EndAs, Integer)))
                .Items.Add(New ListItem(GetFieldValue("MATCH_REGEX"), CType(RuleInfo.RelationType.IsRegex, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_MATCH_REGEX"), CType(RuleInfo.RelationType.IsNotRegex, Integer)))
            End With
            With cboSizeRel
                .Items.Clear()
                .Items.Add(New ListItem(GetFieldValue("LESS_THAN"), CType(RuleInfo.RelationType.LessThan, Integer)))
                .Items.Add(New ListItem(GetFieldValue("NOT_LESS_THAN"), CType(RuleInfo.RelationType.NotLessThan, Integer)))
            End With
            chkRefuse.Text = GetFieldValue("REFUSE")
            chkForwardEnabled.Text = GetFieldValue("FORWARD_TO")
            chkSaveForward.Text = GetFieldValue("SAVE_FORWARD")
            chkSavetoEnabled.Text = GetFieldValue("SAVE_TO")
            chkReplyEnabled.Text = GetFieldValue("AUTO_REPLY")

            RangeValidator1.Text = GetFieldValue("EDIT_FILER_CHK_1")
            lcDi = New LocalDataInterface
            With cboSaveToFolder
                .Items.Clear()
                ' These values are SysFolders members, and the selected one is saved as save_to.
                .Items.Add(New ListItem(GetFieldValue("INBOX"), SysFolders.Inbox))
                .Items.Add(New ListItem(GetFieldValue("DELETED"), SysFolders.Deleted))
                .Items.Add(New ListItem(GetFieldValue("TRASH"), SysFolders.Trash))
            End With
            '载入数据分支
            If (Not Me.Request("id") Is Nothing) And (Me.Request("id") <> "") Then
                ' A non-numeric id makes this conversion throw before any query runs.
                m_ruleID = CType(Request("id"), Long)
                ' The inner join returns one row per condition, each repeating the rule's own
                ' columns. A rule with no rows in the condition table therefore returns nothing
                ' and is reported as ID_NOT_EXIST. The domain filter does the same for an id that
                ' belongs to another domain.
                ruleTable = lcDi.GetTable( _
                        "select a.*,b.field_type,b.field_value,b.relation,b.enabled as enabled2,b.must_q from " & TBL_RULE & " as a" _
                        & " inner join " & TBL_RULE_INFO & " as b on a.id=b.rule_id where a.id=" & Convert.ToString(m_ruleID) _
                        & " and a.[domain]='" & Replace(DomainName, "'", "''") & "'")
                If ruleTable.Rows.Count > 0 Then
                    m_isEdit = True
                    Dim i As Integer = 0

                    ' The rule's own columns repeat on every joined row, so the first row is
                    ' enough for them.
                    chkInbound.Checked = CType(ruleTable.Rows(0).Item("inbound"), Boolean)
                    txtRuleName.Text = CStr(ruleTable.Rows(0).Item("name"))
                    chkEnabled.Checked = CType(ruleTable.Rows(0).Item("enabled"), Boolean)
                    chkUseNext.Checked = CType(ruleTable.Rows(0).Item("use_next"), Boolean)
                    chkRefuse.Checked = CType(ruleTable.Rows(0).Item("refuse"), Boolean)
                    chkSavetoEnabled.Checked = CType(ruleTable.Rows(0).Item("enable_saveto"), Boolean)
                    ' SelectedValue must match one of the SysFolders values added above, or the
                    ' DropDownList rejects it. The same applies to each stored relation and the
                    ' lists filled from RelationType.
                    cboSaveToFolder.SelectedValue = CStr(ruleTable.Rows(0).Item("save_to"))
                    chkReplyEnabled.Checked = CType(ruleTable.Rows(0).Item("enable_reply"), Boolean)
                    chkSaveForward.Checked = CType(ruleTable.Rows(0).Item("save_forward"), Boolean)
                    chkForwardEnabled.Checked = CType(ruleTable.Rows(0).Item("enable_forward"), Boolean)
                    chkReturn.Checked = CType(ruleTable.Rows(0).Item("return"), Boolean)
                    txtForward.Text = CheckNull(ruleTable.Rows(0).Item("forward"))
                    txtReply.Text = CheckNull(ruleTable.Rows(0).Item("reply"))
                    txtReturnMessage.Text = CheckNull(ruleTable.Rows(0).Item("returnMessage"))

                    ' Rows(0) exists because the count was checked above. The loop visits each row
                    ' once and stops after the last one. If two rows share a field_type, the later
                    ' row overwrites the controls. An unknown field_type is skipped.
                    Do
                        Select Case CType(ruleTable.Rows(i).Item("field_type"), Integer)
                            Case RuleInfo.FieldTypes.From
                                chkFromEnabled.Checked = CType(ruleTable.Rows(i).Item("enabled2"), Boolean)
                                txtFromValue.Text = CheckNull(ruleTable.Rows(i).Item("field_value"))
                                cboFromRel.SelectedValue = CStr(ruleTable.Rows(i).Item("relation"))
                                chkFromMatch.Checked = CType(ruleTable.Rows(i).Item("must_q"), Boolean)
                            Case RuleInfo.FieldTypes.AttachName
                                chkAttachnameEnabled.Checked = CType(ruleTable.Rows(i).Item("enabled2"), Boolean)
                                txtAttachNameValue.Text = CheckNull(ruleTable.Rows(i).Item("field_value"))
                                cboAttachNameRel.SelectedValue = CStr(ruleTable.Rows(i).Item("relation"))
                                chkAttachnameMatch.Checked = CType(ruleTable.Rows(i).Item("must_q"), Boolean)
                            Case RuleInfo.FieldTypes.Reciever
                                chkReceiverEnabled.Checked = CType(ruleTable.Rows(i).Item("enabled2"), Boolean)
                                txtReceiverValue.Text = CheckNull(ruleTable.Rows(i).Item("field_value"))
                                cboReceiverRel.SelectedValue = CStr(ruleTable.Rows(i).Item("relation"))
                                chkReceiverMatch.Checked = CType(ruleTable.Rows(i).Item("must_q"), Boolean)
                            Case RuleInfo.FieldTypes.Size
                                chkSizeEnabled.Checked = CType(ruleTable.Rows(i).Item("enabled2"), Boolean)
                                txtSizeValue.Text = CheckNull(ruleTable.Rows(i).Item("field_value"))
                                cboSizeRel.SelectedValue = CStr(ruleTable.Rows(i).Item("relation"))
                            Case RuleInfo.FieldTypes.Subject
                                chkSubjectEnabled.Checked = CType(ruleTable.Rows(i).Item("enabled2"), Boolean)
                                txtSubjectValue.Text = CheckNull(ruleTable.Rows(i).Item("field_value"))
                                cboSubjectRel.SelectedValue = CStr(ruleTable.Rows(i).Item("relation"))
                                chkSubjectMatch.Checked = CType(ruleTable.Rows(i).Item("must_q"), Boolean)
                            Case RuleInfo.FieldTypes.BodyText
                                chkBodyTextEnabled.Checked = CType(ruleTable.Rows(i).Item("enabled2"), Boolean)
                                txtBodyTextValue.Text = CheckNull(ruleTable.Rows(i).Item("field_value"))
                                cboBodyTextRel.SelectedValue = CStr(ruleTable.Rows(i).Item("relation"))
                                chkBodyTextMatch.Checked = CType(ruleTable.Rows(i).Item("must_q"), Boolean)
                            Case RuleInfo.FieldTypes.Sender
                                chkSenderEnabled.Checked = CType(ruleTable.Rows(i).Item("enabled2"), Boolean)
                                txtSenderValue.Text = CheckNull(ruleTable.Rows(i).Item("field_value"))
                                cboSenderRel.SelectedValue = CStr(ruleTable.Rows(i).Item("relation"))
                                chkSenderMatch.Checked = CType(ruleTable.Rows(i).Item("must_q"), Boolean)
                        End Select
                        If i >= ruleTable.Rows.Count - 1 Then
                            Exit Do
                        Else
                            i = i + 1
                        End If
                    Loop
                Else
                    EndOut(GetFieldValue("ID_NOT_EXIST"))
                End If
                ruleTable.Dispose()
            ElseIf (Me.Request("inbound") Is Nothing) Or (Me.Request("inbound") <> 0) Then
                chkInbound.Checked = True
            End If
            ruleTable = Nothing
            lcDi = Nothing
            ' The edit flag and rule id travel in ViewState to Button1_Click. For a new rule they
            ' are False and 0, which sends the save down the insert branch.
            ViewState.Add("edit", m_isEdit)
            ViewState.Add("ruleid", m_ruleID)
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim m_isEdit As Boolean
        Dim lcDi As LocalDataInterface
        Dim i As Integer

        Dim Rule As BrisaTo.Filter.Rule
        Dim info As BrisaTo.Filter.RuleInfo

        Dim ruleID As Long
        Dim lcInfo As ArrayList
        '保存基础数据
        Rule = New BrisaTo.Filter.Rule
        Rule.Name = txtRuleName.Text.Trim()
        Rule.UseNext = chkUseNext.Checked
        Rule.EnableReply = chkReplyEnabled.Checked
        Rule.EnableSaveTo = chkSavetoEnabled.Checked
        Rule.EnableForward = chkForwardEnabled.Checked
        Rule.Refuse = chkRefuse.Checked
        Rule.Forward = txtForward.Text.Trim()
        Rule.SaveForward = chkSaveForward.Checked
        ' The folder value is a SysFolders number held as text and converted back to Long for
        ' save_to.
        Rule.SaveToFolder = CType(cboSaveToFolder.SelectedValue, Long)
        Rule.Reply = txtReply.Text.Trim()
        Rule.Return = chkReturn.Checked
        Rule.ReturnMessage = txtReturnMessage.Text.Trim()
        Rule.Enabled = chkEnabled.Checked
        '检查基础数据
        If Rule.Name = "" Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_2"))
        ElseIf (Rule.EnableForward = True) And (Rule.Forward = "") Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_3"))
        ElseIf (Rule.EnableReply = True) And (Rule.Reply = "") Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_4"))
        ElseIf (Rule.Forward <> "") And (IsEmail(Rule.Forward) = False) Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_6"))
        ElseIf StrSize(Rule.Reply) > 2000 Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_7"))
        End If
        '保存条件
        info = New BrisaTo.Filter.RuleInfo
        lcInfo = New ArrayList
        info.Value = Me.txtFromValue.Text.Trim
        info.Enabled = Me.chkFromEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.From
        info.Relation = CType(Me.cboFromRel.SelectedValue, RuleInfo.RelationType)
        ' Ignore is the inverse of the "not ignore case" box and is saved as must_q = Not Ignore.
        ' A ticked box therefore stores must_q = True, and Page_Load ticks the box again from
        ' must_q.
        info.Ignore = (chkFromMatch.Checked = False)
        lcInfo.Add(info)

        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtReceiverValue.Text.Trim
        info.Enabled = Me.chkReceiverEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.Reciever
        info.Relation = CType(Me.cboReceiverRel.SelectedValue, RuleInfo.RelationType)
        info.Ignore = (Me.chkReceiverMatch.Checked = False)
        lcInfo.Add(info)

        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtSubjectValue.Text.Trim
        info.Enabled = Me.chkSubjectEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.Subject
        info.Relation = CType(Me.cboSubjectRel.SelectedValue, RuleInfo.RelationType)
        info.Ignore = (Me.chkSubjectMatch.Checked = False)
        lcInfo.Add(info)

        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtBodyTextValue.Text.Trim
        info.Enabled = Me.chkBodyTextEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.BodyText
        info.Relation = CType(Me.cboBodyTextRel.SelectedValue, RuleInfo.RelationType)
        info.Ignore = (Me.chkBodyTextMatch.Checked = False)
        lcInfo.Add(info)

        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtSenderValue.Text.Trim
        info.Enabled = Me.chkSenderEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.Sender
        info.Relation = CType(Me.cboSenderRel.SelectedValue, RuleInfo.RelationType)
        info.Ignore = (Me.chkSenderMatch.Checked = False)
        lcInfo.Add(info)

        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtAttachNameValue.Text.Trim
        info.Enabled = Me.chkAttachnameEnabled.Checked
        info.FieldType = RuleInfo.FieldTypes.AttachName
        info.Relation = CType(Me.cboAttachNameRel.SelectedValue, RuleInfo.RelationType)
        info.Ignore = (Me.chkAttachnameMatch.Checked = False)
        lcInfo.Add(info)

        info = New BrisaTo.Filter.RuleInfo
        info.Value = Me.txtSizeValue.Text.Trim
        info.Enabled = Me.chkSizeEnabled.Checked
        ' The size condition is stored only when its value is non-empty and numeric. An enabled
        ' size with no value is refused, and a disabled empty size writes no row at all.
        If (info.Value = "") And (info.Enabled = True) Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_8"))
        ElseIf info.Value <> "" Then
            If IsNumeric(info.Value) = False Then
                EndOut(GetFieldValue("EDIT_FILTER_CHK_1"))
            Else
                info.FieldType = RuleInfo.FieldTypes.Size
                info.Relation = CType(Me.cboSizeRel.SelectedValue, RuleInfo.RelationType)
                ' The size condition takes its Ignore flag from the sender-address match box,
                ' since size has no match box of its own.
                info.Ignore = (Me.chkFromMatch.Checked = False)
                lcInfo.Add(info)
            End If
        End If

        ' Refuse switches off save-to and forward before the action check below, so a rule with
        ' only Refuse ticked still counts as having an action.
        If Rule.Refuse = True Then
            Rule.EnableSaveTo = False
            Rule.EnableForward = False
        End If
        ' At least one of the seven conditions must be enabled.
        If (Me.chkFromEnabled.Checked = False) And (Me.chkReceiverEnabled.Checked = False) _
            And (Me.chkAttachnameEnabled.Checked = False) And (Me.chkSubjectEnabled.Checked = False) _
            And (Me.chkSizeEnabled.Checked = False) And (Me.chkBodyTextEnabled.Checked = False) _
            And (Me.chkSenderEnabled.Checked = False) Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_9"))
        ElseIf (Rule.EnableForward = False) And (Rule.Refuse = False) And (Rule.Return = False) _
            And (Rule.EnableReply = False) And (Rule.EnableSaveTo = False) Then
            EndOut(GetFieldValue("EDIT_FILTER_CHK_10"))
        End If

        lcDi = New LocalDataInterface
        ' This flag comes from ViewState and picks update or insert below.
        m_isEdit = CType(ViewState("edit"), Boolean)

        If m_isEdit = True Then
            ruleID = CType(ViewState("ruleid"), Long)
            ' The id comes back from ViewState on postback, so it is checked against the current
            ' domain again before anything is written.
            If lcDi.GetValue("select count(*) from " & TBL_RULE & " where [domain]='" & Replace(DomainName, "'", "''") & "'" _
                & " and id=" & Convert.ToString(ruleID)) = 0 Then
                EndOut(GetFieldValue("ID_NOT_EXIST"))
            End If
            '更新基础信息
            lcDi.DalCommands.ExecuteNonQuery( _
                "Update " & TBL_RULE & " Set [name]=@name,[enabled]=@enabled,[use_next]=@use_next,[refuse]=@refuse," _
                & "[enable_forward]=@enable_forward,[forward]=@forward,[save_forward]=@save_forward,[save_to]=@save_to," _
                & "[Enable_SaveTo]=@Enable_SaveTo,[reply]=@reply,[Enable_Reply]=@Enable_Reply,[inbound]=@inbound,[return]=@return," _
                & "returnMessage=@returnMessage where id=@rule_id and [domain]=@domain", CommandType.Text _
                , New Pair("@domain", DomainName) _
                , New Pair("@name", Rule.Name) _
                , New Pair("@enabled", Rule.Enabled) _
                , New Pair("@use_next", Rule.UseNext) _
                , New Pair("@refuse", Rule.Refuse) _
                , New Pair("@enable_forward", Rule.EnableForward) _
                , New Pair("@forward", Rule.Forward) _
                , New Pair("@save_forward", Rule.SaveForward) _
                , New Pair("@save_to", Rule.SaveToFolder) _
                , New Pair("@Enable_SaveTo", Rule.EnableSaveTo) _
                , New Pair("@reply", Rule.Reply) _
                , New Pair("@Enable_Reply", Rule.EnableReply) _
                , New Pair("@inbound", chkInbound.Checked) _
                , New Pair("@return", Rule.Return) _
                , New Pair("@returnMessage", Rule.ReturnMessage) _
                , New Pair("@rule_id", ruleID))
            '删除表tblDomainRuleInfo相关信息
            lcDi.DalCommands.ExecuteNonQuery("delete from " & TBL_RULE_INFO & " where rule_id=" & Convert.ToString(ruleID))
        Else
            Dim maxRule As Long = CType(lcDi.GetValue("select MaxRules from tblDomain where domain='" & Replace(DomainName, "'", "''") & "'"), Long)
            ' A MaxRules of -1 means no limit. Otherwise a new rule is refused once the count
            ' reaches the limit: with MaxRules 10 and 10 rules already stored, the eleventh is
            ' refused. Edits skip this check because they add no rule.
            If (maxRule <> -1) AndAlso (lcDi.GetValue("select count(*) from " & TBL_RULE & " where domain='" & Replace(DomainName, "'", "''") & "'") >= maxRule) Then
                EndOut(String.Format(GetFieldValue("EDIT_FILTER_CHK_11"), maxRule))
            End If
            '添加基础信息
            lcDi.DalCommands.ExecuteNonQuery( _
            "Insert into " & TBL_RULE & " ([domain],[name],[enabled],[use_next],[refuse],[enable_forward]" _
            & ",[forward],[save_forward],[save_to],[Enable_SaveTo],[reply],[Enable_Reply],[inbound],[return],returnMessage)" _
            & " values(@domain,@name,@enabled,@use_next,@refuse,@enable_forward,@forward,@save_forward" _
            & ",@save_to,@Enable_SaveTo,@reply,@Enable_Reply,@inbound,@return,@returnMessage)", CommandType.Text _
            , New Pair("@domain", DomainName) _
            , New Pair("@name", Rule.Name) _
            , New Pair("@enabled", Rule.Enabled) _
            , New Pair("@use_next", Rule.UseNext) _
            , New Pair("@refuse", Rule.Refuse) _
            , New Pair("@enable_forward", Rule.EnableForward) _
            , New Pair("@forward", Rule.Forward) _
            , New Pair("@save_forward", Rule.SaveForward) _
            , New Pair("@save_to", Rule.SaveToFolder) _
            , New Pair("@Enable_SaveTo", Rule.EnableSaveTo) _
            , New Pair("@reply", Rule.Reply) _
            , New Pair("@Enable_Reply", Rule.EnableReply) _
            , New Pair("@return", Rule.Return) _
            , New Pair("@returnMessage", Rule.ReturnMessage) _
            , New Pair("@inbound", chkInbound.Checked))
            ' The new rule's id is read back as the highest id for this domain. It is then used
            ' for both order_no and the condition rows, so nothing may insert a rule for this
            ' domain between the insert above and this read.
            ruleID = CLng(lcDi.GetValue("select top 1 id from " & TBL_RULE & " where [domain]='" & Replace(DomainName, "'", "''") & "'" _
                & " order by id desc"))
            ' order_no starts out equal to the new id. For example, rule 57 gets order_no 57.
            lcDi.DalCommands.ExecuteNonQuery("update " & TBL_RULE & " set order_no=id where id=" & Convert.ToString(ruleID))
        End If
        ' For an edit, this loop recreates the conditions deleted above. For a new rule it writes
        ' them for the id just read back. Its order follows lcInfo: from, to, subject, body,
        ' sender, attachment name, then size.
        For i = 0 To lcInfo.Count - 1
            info = CType(lcInfo(i), BrisaTo.Filter.RuleInfo)
            lcDi.DalCommands.ExecuteNonQuery( _
                "Insert into " & TBL_RULE_INFO & " ([rule_id],[Field_type],[relation],[field_value]" _
                & ",[must_q],[Enabled]) values(@rule_id,@Field_type,@relation,@field_value" _
                & ",@must_q,@Enabled)", CommandType.Text _
                , New Pair("@rule_id", ruleID) _
                , New Pair("@Field_type", info.FieldType) _
                , New Pair("@relation", info.Relation) _
                , New Pair("@field_value", info.Value) _
                , New Pair("@must_q", Not (info.Ignore)) _
                , New Pair("@Enabled", info.Enabled))
        Next
        lcInfo = Nothing
        ' The list page is told which direction to show, 1 for inbound and 0 for outbound,
        ' matching the saved rule.
        Response.Redirect("filter.aspx?inbound=" & IIf(Me.chkInbound.Checked, 1, 0))
    End Sub

End Class
