Imports BrisaTo.Fun.Global
Imports System.Web.UI.WebControls
Imports BrisaTo.DES
Imports BrisaTo.ePOP3DBAccData
Imports System.IO

Public Class domain_edit
    Inherits PageBaseAdmin
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDomainName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDomain As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPassword As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPass As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSize As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSize As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMaxUsers As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUserCount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblExpireDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOutDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMaxLeaveDays As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMaxLeaveDay As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMaxRules As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMaxRules As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUserMaxRules As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUserMaxRules As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMaxAddresses As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMaxAddresses As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUserMaxAddresses As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUserMaxAddresses As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEnabled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkEnabled As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblOptions As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkSendLimit As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkReceiveLimit As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkECPass As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowCList As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRegEnable As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblMd5Pass As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMd5Key As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblComName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblComAddr As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComAddress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComTelephone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmail As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComEmail As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblContact As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComLinkMan As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents chkNew As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnDelete As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnLimitList As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnShare As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Const ENCRYPT_TEXT As String = "<Encrypted>"

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile,Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance,Global.BelriZo.Global)
        End Get
    End Property

    ''' <summary>
    ''' Runs the designer hook before Page_Load, so any wiring added to InitializeComponent is in
    ''' place before the fields are read or filled.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页所使用的代码
        InitializeComponent()
    End Sub

    '注意: 以下过程是 Web 窗体设计器所必需的
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Fills the form on the first request only; on postbacks the controls keep their values
    ''' through view state, so Button1_Click reads what the user edited rather than values reloaded
    ''' from the database.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack = False Then
            '初始化控件显示值,使之符合多语言需求

            Label1.Text = GetFieldValue("NEW_DOMAIN")
            lblComAddr.Text = GetFieldValue("ADDRess")
            lblComName.Text = GetFieldValue("NAME")
            lblContact.Text = GetFieldValue("LINKMAN")
            lblDomainName.Text = GetFieldValue("DOMAIN_NAME")
            lblEmail.Text = GetFieldValue("EMAIL")
            lblEnabled.Text = GetFieldValue("ENABLED")
            lblExpireDate.Text = GetFieldValue("EXPIRE_DATE")
            lblMaxAddresses.Text = GetFieldValue("MAX_ADDRESSES")
            lblMaxLeaveDays.Text = GetFieldValue("MAX_LEAVE_DAYS")
            lblMaxRules.Text = GetFieldValue("MAX_RULES")
            lblMaxUsers.Text = GetFieldValue("MAX_USERS")
            lblUserMaxAddresses.Text = GetFieldValue("USER_MAX_ADDRESSES")
            lblUserMaxRules.Text = GetFieldValue("USER_MAX_RULES")
            lblMd5Pass.Text = GetFieldValue("MD5_PASSWORD")
            lblOptions.Text = GetFieldValue("OPTIONS")
            lblPassword.Text = GetFieldValue("PASSWORD")
            lblSize.Text = GetFieldValue("SIZE")
            lblTel.Text = GetFieldValue("TEL")
            chkECPass.Text = GetFieldValue("MODIFY_PASSWORD")
            chkShowCList.Text = GetFieldValue("SHOW_CONTACTS")
            chkRegEnable.Text = GetFieldValue("REG_ENABLED")
            chkEnabled.Text = GetFieldValue("ENABLED")
            Button1.Text = GetFieldValue("SAVE")
            btnDelete.Text = GetFieldValue("DELETE")


            ' Puts the localized delete-confirmation text into a hidden form field named
            ' _DEL_CONFIRM on the rendered page.
            ClientScript.RegisterHiddenField("_DEL_CONFIRM", GetFieldValue("DEL_CONFIRM"))

            ' The domain query value picks the mode: a missing value (Nothing) also compares equal
            ' to "" in VB, so both absent and empty query strings leave the blank new-domain form.
            Dim dName As String = Request.QueryString("domain")
            If dName <> "" Then
                'edit domain
                Dim dt As DataTable
                Dim localDal As New LocalDataInterface
                ' The domain name is passed as the @domain parameter rather than concatenated into
                ' the SQL, and only the first table of the returned DataSet is used.
                dt = CType(localDal.DalCommands.ExecuteQuery(ReturnType.TypeDataSet, "select * from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", dName)), DataSet).Tables(0)
                ' With no matching row the page shows the not-existed message followed by the
                ' requested name, e.g. ": example.com", instead of filling the form.
                If dt.Rows.Count > 0 Then
                    txtDomain.Text = dt.Rows(0)("domain")
                    ' The stored password is never shown; the placeholder goes into the box, and
                    ' Button1_Click leaves the password column untouched while the box still holds
                    ' exactly this text.
                    txtPass.Text = ENCRYPT_TEXT

                    ' A size of -1 is passed through unchanged; any other size is stored in bytes
                    ' and shown in megabytes, e.g. 10485760 / 1024 / 1024 = 10.
                    If dt.Rows(0)("size") = -1 Then
                        txtSize.Text = "-1"
                    Else
                        ' The division yields a Double, so a byte count that is not a whole number
                        ' of megabytes shows as a fraction, which CLng rounds to a whole number on
                        ' save.
                        txtSize.Text = dt.Rows(0)("size") / 1024 / 1024
                    End If
                    txtUserCount.Text = dt.Rows(0)("max_user")
                    ' A stored expiry matching 2079/6/6 is shown as a blank box; Button1_Click
                    ' writes that same date back when the box is left blank, so the two steps
                    ' round-trip.
                    txtOutDate.Text = IIf(dt.Rows(0)("out_date") = "2079/6/6", "", dt.Rows(0)("out_date"))
                    txtMaxLeaveDay.Text = dt.Rows(0)("maxLeaveDay")

                    txtMaxRules.Text = dt.Rows(0)("maxRules")
                    txtUserMaxRules.Text = dt.Rows(0)("userMaxRules")
                    txtMaxAddresses.Text = dt.Rows(0)("maxaddresses")
                    txtUserMaxAddresses.Text = dt.Rows(0)("userMaxaddresses")

                    ' The flag columns are assigned straight to Checked through implicit
                    ' conversion, unlike the text columns below, which go through CheckNull.
                    chkEnabled.Checked = dt.Rows(0)("enabled")
                    chkSendLimit.Checked = dt.Rows(0)("sendLimit")
                    chkReceiveLimit.Checked = dt.Rows(0)("receiveLimit")
                    chkECPass.Checked = dt.Rows(0)("enable_changepass")
                    chkShowCList.Checked = dt.Rows(0)("show_common_list")
                    chkRegEnable.Checked = dt.Rows(0)("Reg_Enable")

                    ' The MD5 key and the company fields below are wrapped in CheckNull before
                    ' display, while the numeric and flag columns above are read directly.
                    txtMd5Key.Text = CheckNull(dt.Rows(0)("md5key"))


                    txtComName.Text = CheckNull(dt.Rows(0)("com_name"))
                    txtComLinkMan.Text = CheckNull(dt.Rows(0)("com_linkman"))
                    txtComEmail.Text = CheckNull(dt.Rows(0)("com_email"))
                    txtComTelephone.Text = CheckNull(dt.Rows(0)("com_phone"))
                    txtComAddress.Text = CheckNull(dt.Rows(0)("com_addr"))

                    ' Clearing chkNew sends the save to the update branch of Button1_Click, and
                    ' disabling txtDomain keeps the key used in the update's WHERE clause from
                    ' being edited.
                    chkNew.Checked = False
                    txtDomain.Enabled = False
                    Label1.Text = GetFieldValue("EDIT_DOMAIN")
                    ' The delete, limit-list and share buttons only make sense for an existing
                    ' domain, so they are shown only in edit mode.
                    btnDelete.Visible = True
                    btnLimitList.Visible = True
                    btnShare.Visible = True
                    btnShare.Text = GetFieldValue("DOMAIN_CNAME")
                Else
                    EndOut(GetFieldValue("DOMAIN_NOT_EXISTED") & ": " & dName)
                End If
            Else
                'new domain
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the form, then either inserts a new domain and creates its mailbox folder, or
    ''' updates the existing row; both branches share one parameter list built after validation
    ''' succeeds.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim dName As String = txtDomain.Text.Trim
        Dim pass As String = txtPass.Text.Trim
        Dim size As String = txtSize.Text.Trim
        Dim userCount As String = txtUserCount.Text.Trim
        Dim enabled As Boolean = chkEnabled.Checked
        Dim outDate As String = txtOutDate.Text.Trim
        Dim com_name As String = txtComName.Text.Trim
        Dim com_linkman As String = txtComLinkMan.Text.Trim
        Dim com_address As String = txtComAddress.Text.Trim
        Dim com_email As String = txtComEmail.Text.Trim
        Dim com_phone As String = txtComTelephone.Text.Trim

        ' Blank limit boxes become -1 before validation, so leaving them empty passes the
        ' IsNumeric checks below and is stored as -1; the boxes themselves are changed, so a
        ' re-rendered page shows -1.
        If txtMaxRules.Text = "" Then txtMaxRules.Text = "-1"
        If txtUserMaxRules.Text = "" Then txtUserMaxRules.Text = "-1"
        If txtMaxAddresses.Text = "" Then txtMaxAddresses.Text = "-1"
        If txtUserMaxAddresses.Text = "" Then txtUserMaxAddresses.Text = "-1"

        ' Checks run in a fixed order and only the first failing one is reported: required fields,
        ' then size and user count, then date, leave days, and finally the four limits.
        If dName = "" Or pass = "" Then
            EndOut(GetFieldValue("DOMAIN_PASS_REQ"))
        ElseIf Not IsNumeric(size) Or Not IsNumeric(userCount) Then
            EndOut(GetFieldValue("NUMERIC_REQ") & ": " & GetFieldValue("SIZE") & ", " & GetFieldValue("MAX_USERS"))
        ElseIf outDate <> "" And Not IsDate(outDate) Then
            EndOut(GetFieldValue("DATE_REQ") & ": " & GetFieldValue("EXPIRE_DATE"))
        ElseIf txtMaxLeaveDay.Text <> "" And Not IsNumeric(txtMaxLeaveDay.Text) Then
            EndOut(GetFieldValue("NUMERIC_REQ") & ": " & GetFieldValue("MAX_LEAVE_DAYS"))
        ElseIf Not IsNumeric(txtMaxRules.Text) Or Not IsNumeric(txtUserMaxRules.Text) Or Not IsNumeric(txtMaxAddresses.Text) Or Not IsNumeric(txtUserMaxAddresses.Text) Then
            EndOut(GetFieldValue("NUMERIC_REQ") & ": " & GetFieldValue("MAX_RULES") & ", " & GetFieldValue("MAX_ADDRESSES") & ", " & GetFieldValue("USER_MAX_ADDRESSES") & ", " & GetFieldValue("USER_MAX_RULES"))
        Else
            ' A blank leave-day box is set to 0 after validation, so CInt further down always
            ' receives a number.
            If txtMaxLeaveDay.Text = "" Then txtMaxLeaveDay.Text = "0"


            ' Size is entered in megabytes and stored in bytes; Long is needed because 2048 MB
            ' gives 2048 * 1024 * 1024 = 2147483648, just past the Integer maximum, while -1 is
            ' kept as is.
            Dim domainSize As Long = CLng(size)
            If domainSize <> -1 Then domainSize = domainSize * 1024 * 1024

            ' A blank expiry is stored as 2079/6/6, which Page_Load turns back into a blank box.
            If outDate = "" Then outDate = "2079/6/6"


            Dim dal As New LocalDataInterface

            ' Every parameter common to insert and update is added here; @pass is appended later
            ' in each branch because only those branches know whether a password is written.
            Dim alParam As New ArrayList
            '为企业用户更新信息
            alParam.Add(New Pair("@domain", dName))

            alParam.Add(New Pair("@size", domainSize))
            alParam.Add(New Pair("@max_user", CLng(userCount)))

            alParam.Add(New Pair("@maxRules", CLng(txtMaxRules.Text)))
            alParam.Add(New Pair("@UsermaxRules", CLng(txtUserMaxRules.Text)))
            alParam.Add(New Pair("@maxAddresses", CLng(txtMaxAddresses.Text)))
            alParam.Add(New Pair("@UsermaxAddresses", CLng(txtUserMaxAddresses.Text)))

            alParam.Add(New Pair("@enabled", enabled))
            alParam.Add(New Pair("@out_date", CDate(outDate)))
            alParam.Add(New Pair("@com_name", com_name))
            alParam.Add(New Pair("@com_phone", com_phone))
            alParam.Add(New Pair("@com_email", com_email))
            alParam.Add(New Pair("@com_linkman", com_linkman))
            alParam.Add(New Pair("@com_addr", com_address))

            alParam.Add(New Pair("@md5key", txtMd5Key.Text.Trim))

            alParam.Add(New Pair("@enable_changepass", chkECPass.Checked))
            alParam.Add(New Pair("@show_c_list", chkShowCList.Checked))
            alParam.Add(New Pair("@SendLimit", chkSendLimit.Checked))
            alParam.Add(New Pair("@ReceiveLimit", chkReceiveLimit.Checked))
            alParam.Add(New Pair("@Reg_Enable", chkRegEnable.Checked))
            ' CInt, not CLng, is used for leave days, so this value must fit in an Integer.
            alParam.Add(New Pair("@maxLeaveDay", CInt(txtMaxLeaveDay.Text)))

            ' chkNew decides the branch: checked inserts a new row, unchecked updates the row
            ' keyed by the domain name; Page_Load unchecks it in edit mode.
            If chkNew.Checked = True Then
                ' The domain name is checked by building a sample address with it as the host part
                ' and reusing the e-mail validator.
                If Not BrisaTo.Fun.Global.IsEmail("Abc@" + dName) Then
                    EndOut(GetFieldValue("INVALID_DOMAIN_NAME"))
                End If

                ' A domain that already has a row is rejected before any insert, using the same
                ' parameterized lookup as Page_Load.
                If CType(dal.DalCommands.ExecuteQuery(ReturnType.TypeDataSet, "select * from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", dName)), DataSet).Tables(0).Rows.Count > 0 Then
                    'existed
                    EndOut(GetFieldValue("DOMAIN_EXISTED"))
                End If

                ' The mailbox root is the binPath app setting plus \mailbox; its existence is
                ' checked before the per-domain folder is added.
                Dim netcSmtpPath As String = GetAppSetting("binPath", "")
                Dim dmailBoxPath As String = netcSmtpPath & "\mailbox"
                If Not Directory.Exists(dmailBoxPath) Then
                    EndOut(GetFieldValue("MAILBOX_PATH_NOT_EXISTED"))
                End If
                dmailBoxPath = dmailBoxPath & "\" & dName
                ' Collapses doubled backslashes, e.g. binPath C:\bin\ gives
                ' C:\bin\\mailbox\example.com, which becomes C:\bin\mailbox\example.com.
                dmailBoxPath = dmailBoxPath.Replace("\\", "\")
                '开始创建企业邮箱
                '首先添加到数据库
                alParam.Add(New Pair("@pass", Encrypt(pass, "CHANGEME", "")))
                ' The row is inserted before the folder is created, so the Catch below can undo
                ' the insert by deleting the row when folder creation throws.
                dal.DalCommands.ExecuteNonQuery("Insert into tblDomain ([domain],pass,[size],[max_user],[enabled],out_date,Com_Name,Com_Email,Com_Linkman,Com_Addr,Com_phone,enable_changepass,sendLimit,ReceiveLimit,md5key,maxLeaveDay,show_common_list,maxRules,UserMaxRules,MaxAddresses,UserMaxAddresses,Reg_Enable) values(@domain,@pass,@size,@max_user,@enabled,@out_date,@com_name,@com_Email,@com_linkman,@com_addr,@com_phone,@enable_changepass,@sendLimit,@receiveLimit,@md5key,@maxLeaveDay,@show_c_List,@maxRules,@UserMaxRules,@MaxAddresses,@UserMaxAddresses,@Reg_Enable)", CommandType.Text, alParam)
                Try
                    ' An existing folder for the domain is reused rather than treated as an error.
                    If Not Directory.Exists(dmailBoxPath) Then Directory.CreateDirectory(dmailBoxPath)
                Catch err As Exception
                    '创建邮箱目录失败
                    dal.DalCommands.ExecuteNonQuery("delete from tbldomain where [domain]=@domain", CommandType.Text, New Pair("@domain", dName))
                    EndOut(GetFieldValue("CREATE_DOMAIN_PATH_FAILED"))
                End Try

                ' After a successful create, the user is sent to the domain list with the success
                ' message.
                HintTo(GetFieldValue("CREATE_DOMAIN_OK"), VPath() & "/admin/domain_list.aspx")
            Else
                'update domain info
                Dim sqlString As String = "Update tblDomain set "
                ' The password is re-encrypted and written only when the box no longer holds the
                ' placeholder; otherwise the pass column is left out of the SET list and keeps its
                ' stored value.
                If pass <> ENCRYPT_TEXT Then
                    sqlString = sqlString & "pass=@pass,"
                    alParam.Add(New Pair("@pass", Encrypt(pass, "CHANGEME", "")))
                End If

                ' The WHERE clause uses the domain name from the disabled text box, so the update
                ' touches the row that was loaded for editing.
                sqlString = sqlString & "[size]=@size,max_user=@max_user,[enabled]=@enabled,maxLeaveDay=@maxLeaveDay,out_date=@out_date,com_name=@com_name,com_email=@com_Email,com_linkman=@com_linkman,com_addr=@com_addr,com_phone=@com_phone,enable_changepass=@enable_changepass,sendLimit=@sendLimit,ReceiveLimit=@receiveLimit,md5key=@md5key,show_common_list=@show_c_list,maxRules=@maxRules,UserMaxRules=@userMaxRules,MaxAddresses=@MaxAddresses,UserMaxAddresses=@UserMaxAddresses,Reg_Enable=@Reg_Enable where [domain]=@domain"
                dal.DalCommands.ExecuteNonQuery(sqlString, CommandType.Text, alParam)

                ' After saving, the page reloads in edit mode for the same domain, so the stored
                ' values are read back through Page_Load.
                HintTo(GetFieldValue("EDIT_DOMAIN_OK"), VPath() & "/admin/domain_edit.aspx?domain=" & dName)
            End If
        End If

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Response.Write("hello world")
        ' The actual deletion happens on domain_del.aspx, which receives the domain name in the
        ' query string.
        Response.Redirect("domain_del.aspx?domain=" & txtDomain.Text)
    End Sub

    Private Sub btnShare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShare.Click
        ' Passes the current domain to domain_Share.aspx through the query string; this page does
        ' no sharing work itself.
        Response.Redirect("domain_Share.aspx?domain=" & txtDomain.Text)
    End Sub

End Class
