Imports BrisaTo.Fun.Global
Partial Public Class User_Edit
    Inherits PageBaseDomain
    ''' <summary>
    ''' Placeholder shown in the password box when an existing user is loaded. On save, a password
    ''' equal to this text means the stored password is kept, so the update leaves the pass column
    ''' alone.
    ''' </summary>
    Const ENCRYPT_TEXT As String = "<Encrypted>"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs on page Init, before Page_Load, so the designer initialization is done before any
    ''' control is read or filled.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        'Web 窗体设计器修改此文件。
        '不要使用代码编辑器修改此文件。
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Sets every caption, checkbox label, button text and validator message from localized strings
    ''' looked up by key through GetFieldValue. Page_Load calls it only on the first request, not on
    ''' postbacks.
    ''' </summary>
    Private Sub InitLocal()
        lblDept.Text = GetFieldValue("DEPT")
        lblEnabled.Text = GetFieldValue("ENABLED")
        lblExpireDate.Text = GetFieldValue("EXPIRE_DATE")
        lblExpireDateC.Text = GetFieldValue("EXPIRE_DATE_COMMENTS")
        lblInvalidSize.Text = GetFieldValue("INVALID_SIZE")
        lblLimit.Text = GetFieldValue("LIMIT")
        lblMailboxSize.Text = GetFieldValue("MAILBOX_SIZE")
        lblMaxAddressCnt.Text = GetFieldValue("USER_MAX_ADDRESSES")
        lblMaxFilterCnt.Text = GetFieldValue("USER_MAX_RULES")
        lblName.Text = GetFieldValue("NAME")
        lblNetDiskSize.Text = GetFieldValue("NET_DISK_SIZE")
        ' The MAX_LENGTH text is a format string. The 16 fills its placeholder and matches the
        ' 16-character password maximum checked in Button1_Click.
        lblPassC.Text = String.Format(GetFieldValue("MAX_LENGTH"), 16)
        lblPassword.Text = GetFieldValue("PASSWORD")
        lblRights.Text = GetFieldValue("RIGHTS")
        lblUsername.Text = GetFieldValue("USERNAME")
        ' The same format string filled with 64, which matches the username length limit that
        ' Button1_Click enforces.
        lblUsernameC.Text = String.Format(GetFieldValue("MAX_LENGTH"), 64)
        lblMaxMessages.Text = GetFieldValue("MAX_MESSAGES")
        lblForward.Text = GetFieldValue("AUTO_FORWARD")
        lblAutoReply.Text = GetFieldValue("AUTO_REPLY")
        'btn
        chkForwardEnabled.Text = GetFieldValue("ENABLED")
        chkSaveForward.Text = GetFieldValue("SAVE_FORWARD")
        chkAutoReplyEnabled.Text = GetFieldValue("ENABLED")
        Button1.Text = GetFieldValue("SAVE")
        btnLimitList.Text = GetFieldValue("LIMIT_LIST")
        chkChangePass.Text = GetFieldValue("MODIFY_PASSWORD")
        chkEnabled.Text = GetFieldValue("ENABLED")
        chkEnableSetForward.Text = GetFieldValue("FORWARD")
        chkReceiveLimit.Text = GetFieldValue("RECEIVE_LIMIT")
        chkSendLimit.Text = GetFieldValue("SEND_LIMIT")
        chkWebLogin.Text = GetFieldValue("WEB_LOGIN")
        RangeValidator1.Text = GetFieldValue("NUMERIC_REQ")
        Rangevalidator2.Text = GetFieldValue("NUMERIC_REQ")
        Label1.Text = GetFieldValue("NEW_USER")
        ' Registers the localized delete confirmation as a hidden form field named _DEL_CONFIRM,
        ' where the page's client script can read it.
        Page.ClientScript.RegisterHiddenField("_DEL_CONFIRM", GetFieldValue("DEL_USER_CONFIRM"))
    End Sub

    ''' <summary>
    ''' On the first request, shows the domain's free space. It then either loads the user named in
    ''' the query string into the form in edit mode, or fills in the domain defaults for a new user.
    ''' Postbacks skip all of this, so typed values are not overwritten.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not IsPostBack Then
            Dim api As New LocalDataInterface
            panel1.Visible = False
            InitLocal()
            ' The query value is only the local part of the address. The full address is built
            ' below as user@DomainName.
            Dim User As String = Request.QueryString.Item("user")
            Dim dtDomain As DataTable = api.GetTable("select size from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", DomainName))
            ' A domain with no row counts as size 0, which leaves no free space. A size of -1
            ' means the domain has no limit.
            Dim DomainSize As Long = CLng(If(dtDomain.Rows.Count > 0, dtDomain.Rows(0)(0), 0))
            Dim AllocatedSize As Long
            ' Allocated space is the sum of mailbox size plus net disk size over all users of the
            ' domain. SUM gives NULL when the domain has no users, which is turned into 0 just
            ' below.
            Dim dr As SqlClient.SqlDataReader = api.GetReader("select sum(size+disk_size) from tblUser where [domain]=@domain", CommandType.Text, New Pair("@domain", DomainName))
            dr.Read()
            If IsDBNull(dr(0)) Then
                AllocatedSize = 0
            Else
                AllocatedSize = dr(0)
            End If
            dr.Close()
            'FreeSize=-1:no_limit
            If DomainSize = -1 Then
                lblDomainSize.Text = GetFieldValue("NO_LIMIT") 'No Limit
            Else
                ' For example, a domain size of 1,073,741,824 bytes with 524,288,000 allocated
                ' shows FormatSize(549,453,824) as free.
                lblDomainSize.Text = FormatSize(DomainSize - AllocatedSize)
            End If
            If User <> "" Then '显示用户信息
                ' Looks the user up by the email column, user@domain. A match switches the form
                ' into edit mode and an empty result ends with USER_NOT_EXISTED.
                Dim dt As DataTable = CType(api.DalCommands.ExecuteQuery(ReturnType.DataSet, "select * from tblUser where [email]=@email", CommandType.Text, New Pair("@email", User & "@" & DomainName)), DataSet).Tables(0)
                If dt.Rows.Count > 0 Then
                    txtUser.Text = CStr(dt.Rows(0)("user"))
                    txtPath.Text = CStr(dt.Rows(0)("path"))
                    ' A NULL expiry date is shown as an empty box.
                    txtOutDate.Text = IIf(IsDBNull(dt.Rows(0)("out_date")), "", dt.Rows(0)("out_date"))
                    ' The stored password is not put into the form. The placeholder goes there
                    ' instead and is recognized on save.
                    txtPass.Text = ENCRYPT_TEXT
                    ' Sizes are stored in bytes and shown in MB, except -1, which is shown
                    ' unchanged. For example, 52,428,800 bytes shows as 50.
                    If dt.Rows(0)("size") = -1 Then
                        txtSize.Text = CStr(-1)
                    Else
                        txtSize.Text = CStr(dt.Rows(0)("size") / 1024 / 1024) '显示到界面上的为MB
                    End If
                    If dt.Rows(0)("disk_size") = -1 Then
                        txtDiskSize.Text = CStr(-1)
                    Else
                        txtDiskSize.Text = CStr(dt.Rows(0)("disk_size") / 1024 / 1024)
                    End If
                    txtUsername.Text = CheckNull(dt.Rows(0)("user_name"))
                    txtDept.Text = CheckNull(dt.Rows(0)("dept"))
                    txtMaxRules.Text = CStr(dt.Rows(0)("maxRules"))
                    txtMaxAddresses.Text = CStr(dt.Rows(0)("maxAddresses"))
                    txtMaxMessages.Text = CStr(dt.Rows(0)("maxMessages"))
                    ' A stored -1 for these two limits is shown as an empty box. Button1_Click
                    ' turns an empty box back into -1 before saving.
                    If txtMaxAddresses.Text = "-1" Then txtMaxAddresses.Text = ""
                    If txtMaxRules.Text = "-1" Then txtMaxRules.Text = ""
                    chkEnabled.Checked = CBool(dt.Rows(0)("enabled"))
                    chkWebLogin.Checked = CBool(dt.Rows(0)("enable_web"))
                    chkChangePass.Checked = CBool(dt.Rows(0)("enable_changepass"))
                    chkEnableSetForward.Checked = CBool(dt.Rows(0)("enable_setforward"))
                    chkSendLimit.Checked = CBool(dt.Rows(0)("sendLimit"))
                    chkReceiveLimit.Checked = CBool(dt.Rows(0)("receiveLimit"))
                    txtForward.Text = CheckNull(dt.Rows(0)("FORWARD"))
                    chkForwardEnabled.Checked = CBool(dt.Rows(0)("ENABLE_FORWARD"))
                    chkSaveForward.Checked = CBool(dt.Rows(0)("SAVE_FORWARD"))
                    chkAutoReplyEnabled.Checked = CBool(dt.Rows(0)("AUTO_REPLY"))
                    txtAutoReply.Text = CheckNull(dt.Rows(0)("REPLY_TEXT"))
                    ' Leaving chkNew unchecked makes Button1_Click run an UPDATE instead of an
                    ' INSERT. The username box is locked because the update finds the row by user
                    ' and domain.
                    chkNew.Checked = False
                    txtUser.Enabled = False
                    Label1.Text = GetFieldValue("EDIT_USER") '"Edit User"
                    ' The delete button is written as raw HTML that calls the client-side postDel
                    ' function. It is rendered only when an existing user is loaded.
                    ltrDelete.Text = "<input type=button value=""" & GetFieldValue("DELETE") & """ onclick=""postDel();"" class=btn>"
                    btnLimitList.Visible = True
                Else
                    EndOut(GetFieldValue("USER_NOT_EXISTED") & " (" & User & ")") '用户不存在)
                End If
            Else '新建用户
                ' Defaults for a new user come from the domain row. Rows(0) is read without a
                ' count check, so the domain row must exist here.
                Dim dt As DataTable = api.GetTable("select def_mailbox_size,def_disk_size,def_max_messages from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", DomainName))
                Dim mailbox_size, disk_size As Long
                Dim max_messages As Int32
                mailbox_size = CLng(dt.Rows(0)(0)) '默认邮箱大小 Byte
                disk_size = CLng(dt.Rows(0)(1)) '默认网络硬盘大小 Byte
                max_messages = CInt(dt.Rows(0)(2))
                If mailbox_size > DomainSize - AllocatedSize And DomainSize <> -1 Then '空间不够
                Else '足够
                End If
                ' The default byte values are shown in MB. For example, 10,485,760 bytes shows as
                ' 10.
                txtSize.Text = CStr(mailbox_size / 1024.0R / 1024) '显示到界面上为MB
                txtDiskSize.Text = CStr(disk_size / 1024.0R / 1024)
                txtMaxMessages.Text = CStr(max_messages)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the form, checks the domain's space and user-count limits, and makes sure the
    ''' mailbox folder exists. It then inserts a new tblUser row or updates the existing one,
    ''' depending on chkNew. Each failed check reports a localized message through EndOut.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The username is trimmed and lower-cased before any check or storage, so "Bob" and "bob"
        ' refer to the same account.
        Dim username As String = txtUser.Text.Trim.ToLower
        Dim pass As String = txtPass.Text.Trim
        Dim tmp As String
        Dim size As String = txtSize.Text.Trim
        Dim disk_size As String = txtDiskSize.Text.Trim
        Dim dept As String = txtDept.Text.Trim
        Dim path As String = txtPath.Text.Trim
        Dim enabled As Boolean = chkEnabled.Checked
        Dim outdate As String = txtOutDate.Text.Trim
        Dim forwardto As String = txtForward.Text.Trim
        ' The auto-reply text is not trimmed, so any whitespace the user typed around it is kept.
        Dim autoreply As String = txtAutoReply.Text
        Dim display_name As String = txtUsername.Text.Trim

        ' Empty limit boxes get values before validation. Rules and addresses become -1, the value
        ' edit mode shows as empty, and messages become 0. These values are written back into the
        ' controls themselves. An empty net disk size becomes 0.
        If txtMaxRules.Text = "" Then txtMaxRules.Text = "-1"
        If txtMaxAddresses.Text = "" Then txtMaxAddresses.Text = "-1"
        If txtMaxMessages.Text = "" Then txtMaxMessages.Text = "0"
        If disk_size = "" Then disk_size = "0"

        '检查用户名,密码,大小
        If username = "" Then EndOut(GetFieldValue("USERNAME_REQ")) : Exit Sub '"Username is required!"
        If pass = "" Then EndOut(GetFieldValue("PASSWORD_REQ")) : Exit Sub '"Password is required!"
        ' The checks run in this order, and the first one that fails reports its message. The
        ' address username@DomainName must also pass IsEmail.
        If username.Length > 64 Then EndOut(GetFieldValue("USERNAME_LENGTH")) : Exit Sub
        If Not BrisaTo.Fun.Global.IsEmail(username & "@" & DomainName) Then EndOut(GetFieldValue("INVALID_USERNAME")) : Exit Sub '"Invalid username!"
        If forwardto <> "" And Not BrisaTo.Fun.Global.IsEmail(forwardto) Then EndOut(GetFieldValue("INVALID_EMAIL")) : Exit Sub '"Invalid email!"
        ' Compared case-insensitively with the user's own address. For example, forwarding bob to
        ' Bob@domain is rejected.
        If forwardto.ToLower = (username & "@" & DomainName).ToLower Then EndOut(GetFieldValue("AUTO_FORWARD_CHK_2")) : Exit Sub '"Auto forward address can't be the same as the current user!"
        If Not IsNumeric(size) Then EndOut(GetFieldValue("NUMERIC_REQ") & " (" & GetFieldValue("MAILBOX_SIZE") & ")") : Exit Sub '"Numeric value required!"
        If Not IsNumeric(disk_size) Then EndOut(GetFieldValue("NUMERIC_REQ") & " (" & GetFieldValue("NET_DISK_SIZE") & ")") : Exit Sub
        If outdate <> "" And Not IsDate(outdate) Then EndOut(GetFieldValue("INVALID_DATE") & " (" & GetFieldValue("EXPIRE_DATE") & ")") : Exit Sub '"Invalid date!"
        ' In edit mode an untouched password box still holds the placeholder, which is 11
        ' characters long, so it passes this 6-to-16 length check.
        If pass.Length < 6 Or pass.Length > 16 Then EndOut(GetFieldValue("PASSWORD_LENGTH")) : Exit Sub '"Password should be meet the requirements!"

        If Not IsNumeric(txtMaxRules.Text) Then EndOut(GetFieldValue("NUMERIC_REQ") & " (" & GetFieldValue("USER_MAX_RULES") & ")") : Exit Sub
        If Not IsNumeric(txtMaxAddresses.Text) Then EndOut(GetFieldValue("NUMERIC_REQ") & " (" & GetFieldValue("USER_MAX_ADDRESSES") & ")") : Exit Sub
        If Not IsNumeric(txtMaxMessages.Text) Then EndOut(GetFieldValue("NUMERIC_REQ") & " (" & GetFieldValue("MAX_MESSAGES") & ")") : Exit Sub

        ' IsNumeric has already accepted these values. CLng rounds any fractional MB with banker's
        ' rounding, so "2.5" becomes 2.
        Dim nSize As Long = CLng(size)
        Dim nDiskSize As Long = CLng(disk_size)
        ' Converts MB to bytes and keeps -1 (unlimited) as it is. For example, 50 becomes
        ' 52,428,800.
        If nSize <> -1 Then nSize = nSize * 1024 * 1024 '界面输入单位为MB,转为Byte保存
        If nDiskSize <> -1 Then nDiskSize = nDiskSize * 1024 * 1024
        ' A blank expiry date is saved as the fixed date 2079/6/6 rather than NULL, so outdate is
        ' never empty after this line.
        If outdate = "" Then outdate = "2079/6/6"

        Dim api As New LocalDataInterface
        Dim dr As SqlClient.SqlDataReader

        '检查用户空间
        If chkNew.Checked Then
            ' For a new user, every existing allocation counts. When editing, the user's own row
            ' is left out, so the old quota is replaced by the new one rather than added to it.
            dr = api.GetReader("select sum(size+disk_size) from tblUser where [domain]=@domain", CommandType.Text, New Pair("@domain", DomainName))
        Else
            dr = api.GetReader("select sum(size+disk_size) from tblUser where [domain]=@domain and [user]<>@user", CommandType.Text, New Pair("@domain", DomainName), New Pair("@user", username))
        End If
        dr.Read()
        ' A NULL sum, meaning no other users, counts as 0.
        Dim AllocatedSize As Long = IIf(IsDBNull(dr(0)), 0, dr(0))
        dr.Close()

        ' Reads the domain's total size and maximum user count. The result of dr.Read is not
        ' checked, so the domain row must exist.
        dr = api.GetReader("select size,max_user from tblDomain where [domain]=@domain", CommandType.Text, New Pair("@domain", DomainName))
        dr.Read()
        Dim DomainSize As Long = CLng(dr("SIZE"))
        Dim MaxUser As Long = CLng(dr("MAX_USER"))
        dr.Close()

        api.Close()
        ' In a domain with a limit, neither the mailbox size nor the disk size may be -1
        ' (unlimited).
        If DomainSize <> -1 And (nSize = -1 Or nDiskSize = -1) Then EndOut(GetFieldValue("NO_SPACE")) '空间不足
        ' Example: a domain of 1,000 MB where other users hold 900 MB. Asking for an 80 MB mailbox
        ' plus 30 MB of disk gives 1,010 MB, which is over 1,000 MB, so NO_SPACE is reported.
        If DomainSize <> -1 And AllocatedSize + nSize + nDiskSize > DomainSize Then EndOut(GetFieldValue("NO_SPACE"))

        Dim user_count As Long
        If chkNew.Checked Then
            ' The user count only matters when creating, and a MaxUser of -1 means no cap. For
            ' example, with MaxUser 10 and 10 existing users, an eleventh is refused with
            ' USER_CNT_LIMIT.
            user_count = CLng(api.GetTable("select count(*) from tblUser where domain=@domain", CommandType.Text, New Pair("@domain", DomainName)).Rows(0)(0))
            If user_count >= MaxUser And MaxUser <> -1 Then EndOut(String.Format(GetFieldValue("USER_CNT_LIMIT"), MaxUser)) 'account number is up to the max number
        End If

        'save user's information & create folder and default folders if it's a new user
        tmp = ""
        If tmp = "" Then
            tmp = GetAppSetting("binPath", "")
            If Not IO.Directory.Exists(tmp) Then EndOut(GetFieldValue("FOLDER_NOT_EXISTED") & " (binPath)") 'binPath dir is not existed!
            tmp = tmp & "\mailbox\" & DomainName & "\" & username
            tmp = tmp.Replace("\\", "\")
            ' Creates the folder whenever it is missing, for existing users as well as new ones.
            If Not IO.Directory.Exists(tmp) Then IO.Directory.CreateDirectory(tmp)
        End If

        ' One parameter list serves both the INSERT and the UPDATE. @pass is added later, only
        ' when a password is to be written, and @path is always saved as an empty string.
        Dim il As New ArrayList

        il.Add(New Pair("@domain", DomainName))
        il.Add(New Pair("@user", username))
        il.Add(New Pair("@size", nSize))
        il.Add(New Pair("@maxRules", CLng(txtMaxRules.Text)))
        il.Add(New Pair("@maxAddresses", CLng(txtMaxAddresses.Text)))
        il.Add(New Pair("@maxMessages", CInt(txtMaxMessages.Text)))
        il.Add(New Pair("@disk_size", nDiskSize))
        il.Add(New Pair("@enabled", enabled))
        il.Add(New Pair("@path", ""))
        il.Add(New Pair("@username", display_name))
        il.Add(New Pair("@dept", dept))

        If outdate.Length = 0 Then
            il.Add(New Pair("@out_date", DBNull.Value))
        Else
            il.Add(New Pair("@out_date", IIf(outdate.Length = 0, DBNull.Value, CDate(outdate))))
        End If
        il.Add(New Pair("@web_login", chkWebLogin.Checked))
        il.Add(New Pair("@enable_changepass", chkChangePass.Checked))
        il.Add(New Pair("@SendLimit", chkSendLimit.Checked))
        il.Add(New Pair("@ReceiveLimit", chkReceiveLimit.Checked))
        il.Add(New Pair("@Enable_SetForward", chkEnableSetForward.Checked))
        il.Add(New Pair("@FORWARD", forwardto))
        il.Add(New Pair("@ENABLE_FORWARD", chkForwardEnabled.Checked))
        il.Add(New Pair("@SAVE_FORWARD", chkSaveForward.Checked))
        il.Add(New Pair("@AUTO_REPLY", chkAutoReplyEnabled.Checked))
        il.Add(New Pair("@REPLY_TEXT", autoreply))

        If chkNew.Checked Then
            '第一步:写入数据库
            pass = BrisaTo.DES.Encrypt(pass, "CHANGEME", "")
            il.Add(New Pair("@pass", pass))
            Dim user_email As String
            If Not BrisaTo.Fun.Global.IsEmail(username & "@" & DomainName) Then
                EndOut(GetFieldValue("INVALID_USERNAME")) '"Invalid username!")
            End If
            user_email = username & "@" & DomainName
            ' An existing row with the same email stops creation with USERNAME_EXISTED before the
            ' insert runs.
            Dim dt1 As DataTable = CType(api.DalCommands.ExecuteQuery(ReturnType.DataSet, "select * from tblUser where email=@email", CommandType.Text, New Pair("@email", user_email)), DataSet).Tables(0)
            If dt1.Rows.Count > 0 Then EndOut(GetFieldValue("USERNAME_EXISTED")) '"Username is used by others"
            Dim sql As String
            sql = "Insert into tblUser ([user],[domain],pass,[size],disk_size,[path],[User_name],[enabled],[FORWARD],[ENABLE_FORWARD],[SAVE_FORWARD],[AUTO_REPLY],[REPLY_TEXT],out_date,dept,enable_web,sendLimit,ReceiveLimit,Enable_Changepass,Enable_SetForward,maxrules,MaxAddresses,MaxMessages) values(@user,@domain,@pass,@size,@disk_size,@path" & _
            ",@username,@enabled,@FORWARD,@ENABLE_FORWARD,@SAVE_FORWARD,@AUTO_REPLY,@REPLY_TEXT,@out_date,@dept,@web_login,@sendLimit,@receiveLimit,@enable_changepass,@Enable_SetForward,@maxRules,@maxAddresses,@maxMessages)"
            Try
                api.DalCommands.ExecuteNonQuery(sql, CommandType.Text, il)
            Catch ex As Exception
                ' An insert failure is reported together with the database exception's message.
                EndOut(GetFieldValue("NEW_USER_FAILED") & ": " & ex.Message) '"New user failed: "
            End Try
            ' Creates the user folder and the four default subfolders 0, -1, -2 and -3 after the
            ' row is inserted. If any of these fails, the catch deletes the new row, so no user is
            ' left in the database without its folders.
            Try
                '第二步:在磁盘上生成用户文件夹
                IO.Directory.CreateDirectory(tmp)
                '第三步:生成默认文件夹
                IO.Directory.CreateDirectory(tmp & "\0")
                IO.Directory.CreateDirectory(tmp & "\-1")
                IO.Directory.CreateDirectory(tmp & "\-2")
                IO.Directory.CreateDirectory(tmp & "\-3")
            Catch ex As Exception
                api.DalCommands.ExecuteNonQuery("delete from tblUser where [user]=@user and [domain]=@domain", CommandType.Text, New Pair("@user", username), New Pair("@domain", DomainName))
                EndOut(GetFieldValue("NEW_USER_FAILED") & ": " & ex.Message) '"New user failed: "
            End Try
            ' On success, shows NEW_USER_OK and points back to the user list page.
            HintTo(GetFieldValue("NEW_USER_OK"), VPath() & "/domain/user_list.aspx") '"User is created successfully")
        Else
            '第一步:更新数据库
            Dim sql As String
            sql = "Update tblUser set "
            ' The pass column is set only when the box no longer holds the placeholder. Saving
            ' without touching the password therefore keeps the stored one.
            If pass <> ENCRYPT_TEXT Then
                pass = BrisaTo.DES.Encrypt(pass, "CHANGEME", "")
                il.Add(New Pair("@pass", pass))
                sql = sql + " pass=@pass,"
            End If
            ' Every other editable column is overwritten from the form. The row is found by the
            ' lower-cased username and the current domain.
            sql = sql + "[size]=@size,out_date=@out_date,path=@path,disk_Size=@disk_size" & _
                ",user_name=@username,[enabled]=@enabled,dept=@dept,enable_web=@web_login," & _
                "sendLimit=@sendLimit,ReceiveLimit=@receiveLimit," & _
                "enable_changepass=@enable_changepass,Enable_SetForward=@Enable_SetForward," & _
                "maxRules=@maxRules,maxAddresses=@maxAddresses,maxMessages=@maxMessages" & _
                ",[FORWARD]=@FORWARD,ENABLE_FORWARD=@ENABLE_FORWARD,SAVE_FORWARD=@SAVE_FORWARD,AUTO_REPLY=@AUTO_REPLY,REPLY_TEXT=@REPLY_TEXT where [user]=@user and [domain]=@domain"
            Try
                api.DalCommands.ExecuteNonQuery(sql, CommandType.Text, il)
            Catch ex As Exception
                EndOut(GetFieldValue("SAVE_FAILED") & ": " & ex.Message) '"Save failed: "
            End Try
            ' On success, reloads this page for the same user so the saved values are shown.
            HintTo(GetFieldValue("SAVE_OK"), VPath() & "/domain/user_edit.aspx?user=" & username)
        End If

    End Sub

    '创建成功返回True,创建时出现错误返回False
    Private Function CreateUserFolder(ByVal Path As String, ByVal User As String) As Boolean
        ' Builds Path\User and its four default subfolders 0, -1, -2 and -3 in order. Any
        ' exception returns False instead of being thrown, and any folders already made stay in
        ' place.
        Try
            IO.Directory.CreateDirectory(Path & "\" & User)
            IO.Directory.CreateDirectory(Path & "\" & User & "\0")
            IO.Directory.CreateDirectory(Path & "\" & User & "\-1")
            IO.Directory.CreateDirectory(Path & "\" & User & "\-2")
            IO.Directory.CreateDirectory(Path & "\" & User & "\-3")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub btnLimitList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLimitList.Click
        ' Opens the limit page for the user in the username box. Page_Load shows this button only
        ' when an existing user is loaded.
        Response.Redirect("user_limit.aspx?user=" & txtUser.Text)
    End Sub
End Class
