Imports BrisaTo.DES ’加密解密
Imports BrisaTo.Fun.Global ’全局方法定义
Public Class Register
    Inherits PageBase

    '''<summary>
    '''user 控件。
    '''</summary>
    Protected WithEvents user As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Domain 控件。
    '''</summary>
    Protected WithEvents Domain As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''pass 控件。
    '''</summary>
    Protected WithEvents pass As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pass2 控件。
    '''</summary>
    Protected WithEvents pass2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''username 控件。
    '''</summary>
    Protected WithEvents username As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''tel 控件。
    '''</summary>
    Protected WithEvents tel As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 控件。
    '''</summary>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Form1 控件。
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile 属性。
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance 属性。
    '''</summary>
    Protected ReadOnly Overloads Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动下面的代码行。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' On first view this fills the form. On postback it validates every field, the verify code and
    ''' the chosen domain's limits, then inserts the user row and builds the mailbox folders,
    ''' deleting the row again if folder creation fails.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Not Page.IsPostBack) Then
            Dim db As LocalDataInterface = New LocalDataInterface()
            Dim t As DataTable
            Me.Button1.Text = Me.GetFieldValue("REGISTER")
            Dim i As Integer
            ' Only domains that are both enabled and open to registration are offered; an empty
            ' result leaves the dropdown empty.
            t = db.GetTable("select [domain] from tblDomain where reg_enable=1 and enabled=1")
            For i = 0 To t.Rows.Count - 1
                Me.Domain.Items.Add(t.Rows(i)("domain"))
            Next
            ' The current language goes into a hidden LANG field so the posted form carries it
            ' back, where the postback branch reads it as lang.
            Me.ClientScript.RegisterHiddenField("LANG", Me.Lang)
            Me.PageTitle = Me.GetFieldValue("FREE_MAILBOX_REGISTER")
        Else
            ' A non-empty lang switches the language before any message is looked up, so the
            ' errors below come out in that language.
            If (Me.Request("lang") <> "") And (Not IsNothing(Me.Request("lang"))) Then
                BelriZo.LangStr.ChangeLang(Me.Request("lang"))
            End If
            ' The account name is trimmed and lowered, so "Bob " and "bob" both register as bob.
            Dim sUser As String = Globals.myRequest("user").Trim.ToLower
            Dim sDomain As String = Globals.myRequest("domain")
            Dim sPass As String = Me.Request("pass")
            Dim sPass2 As String = Me.Request("pass2")
            Dim sEmail As String
            ' The backup email is optional; a missing field becomes empty so its check further
            ' down is skipped.
            If IsNothing(Me.Request("email")) Then
                sEmail = ""
            Else
                sEmail = Me.Request("email").Trim
            End If

            Dim sUsername As String = Me.Request("username")
            Dim sGender As String = Me.Request("sex")
            Dim sTel As String = Me.Request("tel")
            sUser = sUser.Trim
            ' Gender is limited to 0, 1 or 2; anything else, including a missing value, becomes
            ' "0", so the CInt in the insert parameters always has a digit to convert.
            Select Case sGender
                Case "1", "2", "0"
                Case Else
                    sGender = "0"
            End Select

            If Not IsEmail(sUser + "@ABC.COM") Then
                Globals.EndOut(Me.GetFieldValue("INVALID_USERNAME"))
            ElseIf Not IsEmail("ABC@" + sDomain) Then
                Globals.EndOut(Me.GetFieldValue("INVALID_DOMAIN"))
            ElseIf sUser.Length > 64 Then
                Globals.EndOut(Me.GetFieldValue("USERNAME_LENGTH"))
            ElseIf (sPass.Length < 6) Or (sPass.Length > 16) Then
                Globals.EndOut(Me.GetFieldValue("PASSWORD_LENGTH"))
            ElseIf sPass <> sPass2 Then
                Globals.EndOut(Me.GetFieldValue("PASS_DIFFERENT"))
            ElseIf (sEmail <> "") And (Not IsEmail(sEmail)) Then
                Globals.EndOut(Me.GetFieldValue("INVALID_EMAIL"))
            Else
                'check verify....
                Dim vcode As String
                vcode = Globals.myRequest("VerifyCode")
                ' The posted code is compared case-insensitively with the one kept in session
                ' under _regverifycode; an empty session value gets its own message, separate from
                ' a wrong code.
                If vcode = "" Then
                    Globals.EndOut(BelriZo.LangStr.GetFieldValue("verifycode_req"))
                ElseIf Me.Session("_regverifycode") = "" Then
                    Globals.EndOut(BelriZo.LangStr.GetFieldValue("vc_session_out"))
                ElseIf CStr(Me.Session("_regverifycode")).ToLower <> vcode.ToLower Then
                    Globals.EndOut(BelriZo.LangStr.GetFieldValue("verifycode_error"))
                End If
                ' A solved code is good for one post; the next one needs a fresh image.
                Me.Session.Remove("_regverifycode")

                Dim db As LocalDataInterface = New LocalDataInterface()
                Dim t As DataTable
                ' The posted domain is read again from tblDomain, since the posted value need not
                ' be one of the listed items, and its enabled and registration flags are checked a
                ' second time here.
                t = db.GetTable("SELECT * FROM tblDomain where domain=@domain", CommandType.Text, New Pair("@domain", sDomain))
                If t.Rows.Count = 0 Then
                    Globals.EndOut(Me.GetFieldValue("DOMAIN_NOT_EXISTED"))
                ElseIf t.Rows(0)("ENABLED") = False Then
                    Globals.EndOut(Me.GetFieldValue("DOMAIN_DISABLED"))
                ElseIf t.Rows(0)("REG_ENABLE") = False Then
                    Globals.EndOut(Me.GetFieldValue("DOMAIN_REG_DISABLED"))
                Else
                    ' A max_user or size of zero or below switches that limit off in the checks
                    ' that follow.
                    Dim d_max_user As Long = t.Rows(0)("max_user")
                    Dim d_size As Long = t.Rows(0)("size")
                    Dim DefMailboxSize As Long = t.Rows(0)("def_mailbox_size")
                    Dim DefDiskSize As Long = t.Rows(0)("def_disk_size")
                    ' A non-positive default mailbox size falls back to a fixed size.
                    If DefMailboxSize <= 0 Then DefMailboxSize = 10485760

                    Dim cnt As Long = db.GetValue("select count(*) from tblUser where domain=@domain", CommandType.Text, New Pair("@domain", sDomain))
                    ' IsNull turns the sum for a domain with no users into 0.
                    Dim t_used As Long = db.GetValue("select IsNull(sum(used),0) from tblUser where domain=@domain", CommandType.Text, New Pair("@domain", sDomain))
                    '检查帐户数
                    If (d_max_user > 0) And (cnt >= d_max_user) Then
                        ' d_max_user is passed to String.Format as argument 0 of the limit
                        ' message; with max_user 50 and 50 existing accounts registration is
                        ' refused.
                        Globals.EndOut(String.Format(Me.GetFieldValue("USER_CNT_LIMIT"), d_max_user))
                    '检查空间是否足够
                    ElseIf (d_size > 0) And (t_used + DefMailboxSize + DefDiskSize > d_size) Then
                        Globals.EndOut(Me.GetFieldValue("NO_SPACE"))
                    Else
                        ' Duplicates are found by the full address user@domain in the email
                        ' column, while the insert writes user and domain to separate columns.
                        t = db.GetTable("select * from tblUser where email=@email", CommandType.Text, New Pair("@email", sUser + "@" + sDomain))
                        If t.Rows.Count > 0 Then
                            Globals.EndOut(Me.GetFieldValue("USERNAME_EXISTED"))
                        Else
                            Dim SqlParams As New ArrayList
                            ' rd lets the caller choose where to go after success; without it the
                            ' user lands on the login page one level up.
                            Dim RedirectURL As String = Me.Request("rd")
                            If RedirectURL = "" Then
                                RedirectURL = Page.ResolveUrl("../login.aspx")
                            End If

                            ' Only the encrypted password goes into the row.
                            sPass = BrisaTo.DES.Encrypt(sPass, "CHANGEME", "")
                            SqlParams.Add(New Pair("@pass", sPass))
                            SqlParams.Add(New Pair("@domain", sDomain))
                            SqlParams.Add(New Pair("@user", sUser))
                            SqlParams.Add(New Pair("@size", DefMailboxSize))
                            SqlParams.Add(New Pair("@PHONE", sTel))
                            SqlParams.Add(New Pair("@EMAIL_BAK", sEmail))
                            SqlParams.Add(New Pair("@disk_size", DefDiskSize))
                            ' Every new account starts enabled, with web login, password change
                            ' and forwarding all allowed.
                            SqlParams.Add(New Pair("@enabled", 1))
                            ' The path column is stored empty, even though the folders below are
                            ' built from binPath.
                            SqlParams.Add(New Pair("@path", ""))
                            SqlParams.Add(New Pair("@username", sUsername))
                            SqlParams.Add(New Pair("@GENDER", CInt(sGender)))
                            SqlParams.Add(New Pair("@out_date", "2079/6/6"))
                            SqlParams.Add(New Pair("@web_login", 1))
                            SqlParams.Add(New Pair("@enable_changepass", 1))
                            SqlParams.Add(New Pair("@Enable_SetForward", 1))

                            Dim sPath As String = ""
                            If sPath = "" Then
                                sPath = Globals.GetAppSetting("binPath", "")
                                If Not IO.Directory.Exists(sPath) Then
                                    Globals.EndOut(Me.GetFieldValue("FOLDER_NOT_EXISTED") + " (binPath)")
                                End If
                                sPath = sPath & "\mailbox\" & sDomain & "\" & sUser
                                ' Collapses doubled backslashes, for example when binPath already
                                ' ends in one: C:\bin\ joined with \mailbox becomes
                                ' C:\bin\mailbox.
                                sPath = sPath.Replace("\\", "\")
                                If Not IO.Directory.Exists(sPath) Then
                                    IO.Directory.CreateDirectory(sPath)
                                End If
                            End If

                            Dim ins_sql As String = "Insert into tblUser ([user],[domain],pass,[size],disk_size,[path],[User_name],[enabled],GENDER,PHONE,EMAIL_BAK,out_date,enable_web,Enable_Changepass,Enable_SetForward) values(@user,@domain,@pass,@size,@disk_size,@path,@username,@enabled,@GENDER,@PHONE,@EMAIL_BAK,@out_date,@web_login,@enable_changepass,@Enable_SetForward)"

                            Try
                                ' The parameter names in ins_sql must match the Pair names added
                                ' above; a failed insert reports the database's own message.
                                db.DalCommands.ExecuteNonQuery(ins_sql, CommandType.Text, SqlParams)
                            Catch ex As Exception
                                Globals.EndOut(Me.GetFieldValue("NEW_USER_FAILED") + ": " + ex.Message)
                            End Try
                            Try
                                ' Creates the user folder and four subfolders named 0, -1, -2 and
                                ' -3; CreateDirectory does nothing for a folder that already
                                ' exists.
                                IO.Directory.CreateDirectory(sPath)
                                IO.Directory.CreateDirectory(sPath & "\0")
                                IO.Directory.CreateDirectory(sPath & "\-1")
                                IO.Directory.CreateDirectory(sPath & "\-2")
                                IO.Directory.CreateDirectory(sPath & "\-3")
                            Catch ex As Exception '如果路径创建失败,则回退数据库操作
                                ' Undoes the insert by deleting the row keyed by user and domain,
                                ' so a failed folder setup does not leave an account without its
                                ' folders.
                                db.DalCommands.ExecuteNonQuery("delete from tblUser where [user]=@user and [domain]=@domain", CommandType.Text, New Pair("@user", sUser), New Pair("@domain", sDomain))
                                Globals.EndOut(Me.GetFieldValue("NEW_USER_FAILED") + ": " + ex.Message)
                            End Try
                            ' Shows the success text and sends the user on to RedirectURL.
                            Globals.HintTo(Me.GetFieldValue("NEW_USER_OK"), RedirectURL)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
