Imports System.Web
Imports System.Web.UI.WebControls



''' <summary>
''' Handles the login page: a first visit fills the labels and the user-type list from the language
''' strings and can pre-fill a remembered username, while a post checks the credentials against one
''' of three tables chosen by user type. The request's "act" value routes control: logout clears and
''' abandons the session and redirects, changelang switches the language and rebuilds the page, and
''' anything else either renders the form or, on postback, runs PostData. A successful PostData
''' stores the user's details in session, sets or expires the remember-me cookies and redirects to
''' the area for that user type. PostData and ChangeLang both rewrite the "lang" cookie for 365
''' days, so the chosen language outlives the session.
''' </summary>
Public Class Login
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblUsertype As System.Web.UI.WebControls.Label
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Not IsPostBack Then
            Dim strTmp As String

            strTmp = Request("act")

            ' The value is lowered so that act=Logout or act=POST also match; the postback branch
            ' below compares act as sent, so only a lowercase changelang matches there.
            If Not strTmp Is Nothing Then strTmp = strTmp.ToLower

            If strTmp = "logout" Then
                ' RemoveAll empties the session for the rest of this request, because Abandon only
                ' takes effect once the request ends.
                Session.RemoveAll()
                Session.Abandon()
                Response.Redirect(Globals.GetAppSetting("urlHome", "login.aspx"))
            ElseIf strTmp = "post" Then
                PostData()
            ElseIf strTmp = "changelang" Then
                Me.ChangeLang()
            Else
                Me.LoadPage()
            End If
        Else
            ' On postback, any request that is not a language change is treated as a login
            ' attempt.
            If Request("act") = "changelang" Then
                Me.ChangeLang()
            Else
                Me.PostData()
            End If
        End If


    End Sub

    Private Sub LoadPage()
        Response.Write("<!--Lang=" & Lang.ToString() & "//-->")
        Me.PageTitle = LangStr.GetFieldValue("LOGIN_TITLE")

        Me.Button1.Text = LangStr.GetFieldValue("Login")
        Me.lblLogin.Text = LangStr.GetFieldValue("Login_caption")
        Me.lblUsername.Text = LangStr.GetFieldValue("Username")
        Me.lblPassword.Text = LangStr.GetFieldValue("password")
        Me.chkSave.Text = LangStr.GetFieldValue("SAVE_USERNAME")
        Me.lblVerifyCode.Text = GetFieldValue("Verifycode")
        Me.A1.InnerText = GetFieldValue("FREE_MAILBOX_REGISTER")
        
        With cboUserType
            .Items.Clear()
            ' The item values 3, 1 and 2 are the user-type codes that PostData switches on:
            ' mailbox user, domain admin and system admin.
            .Items.Add(New ListItem(LangStr.GetFieldValue("mailbox_user"), 3))
            .Items.Add(New ListItem(LangStr.GetFieldValue("domain_admin"), 1))
            .Items.Add(New ListItem(LangStr.GetFieldValue("system_admin"), 2))
        End With

        If Not Request.Cookies("brisato_user") Is Nothing Then
            Me.txtUser.Text = Request.Cookies("brisato_user").Value
            Try
                ' A missing user_type cookie, or a value not in the list, makes this assignment
                ' throw; the catch keeps the default selection.
                cboUserType.SelectedValue = Request.Cookies("user_type").Value
            Catch ex As Exception

            End Try
            chkSave.Checked = True


        End If

        ' The verification panel appears only when enable_verifycode is "1", the same test
        ' PostData uses before it demands a code.
        Me.Panel1.Visible = (Globals.GetAppSetting("enable_verifycode", "1") = "1")


        Me.ClientScript.RegisterHiddenField("_LANG", CStr(Lang))
    End Sub


    Private Sub PostData()
        ' Put user code to initialize the page here
        Dim sUser As String = Globals.myRequest("txtuser")
        Dim vcode As String
        Dim strPass As String
        Dim strPage As String
        Dim rsTmp As DataTable
        Dim db As LocalDataInterface
        Dim userType As Integer

        strPass = Globals.myRequest("txtpass")

        Session("lang") = Lang
        ' The language is stored as its integer value.
        Response.Cookies("lang").Value = CInt(Lang)
        Response.Cookies("lang").Expires = Today.AddDays(365)

        If sUser = "" Then
            Globals.EndOut(LangStr.GetFieldValue("username_req"))
            Exit Sub
        End If

        If strPass = "" Then
            Globals.EndOut(LangStr.GetFieldValue("password_req"))
            Exit Sub
        End If
        ' The typed code is compared with the session's code without regard to case, so "Ab3x"
        ' matches "aB3X".
        If Globals.GetAppSetting("enable_verifycode", "1") = "1" Then
            vcode = Globals.myRequest("txtVerifyCode")

            If vcode = "" Then
                Globals.EndOut(LangStr.GetFieldValue("verifycode_req"))

            ElseIf Session("_verifycode") = "" Then
                Globals.EndOut(LangStr.GetFieldValue("vc_session_out"))

            ElseIf CStr(Session("_verifycode")).ToLower() <> vcode.ToLower() Then
                Globals.EndOut(LangStr.GetFieldValue("verifycode_error"))
            End If
            ' A solved code serves one post: the next one needs a new image.
            Session.Remove("_verifycode")
        End If

        sUser = sUser.Replace("'", "''").ToLower

        db = New LocalDataInterface
        ' An empty or non-numeric cboUserType makes CInt throw before any query runs.
        userType = CInt(Globals.myRequest("cboUserType"))

        Select Case userType
            Case 3
                ' A mailbox user may type only the local part, so "bob" becomes "bob@" plus the
                ' defDomain setting.
                If sUser.IndexOf("@") = -1 Then
                    sUser = sUser & "@" & Globals.GetAppSetting("defDomain", "ixravik.com")
                End If
                'get cname first
                rsTmp = db.DalCommands.ExecuteQuery(ReturnType.DataSet, "select * from tblDomainCName where CName=@cname", _
                        CommandType.Text, _
                        New Pair("@cname", BrisaTo.Fun.Global.GetDomain(sUser))).Tables(0)
                ' When the address's domain is listed as a CName, its domain part is replaced with
                ' that row's domain, so the tblUser lookup below uses the mapped address.
                If rsTmp.Rows.Count > 0 Then
                    sUser = New BrisaTo.Address(sUser).Username & "@" & rsTmp.Rows(0)("domain")
                End If

                rsTmp = db.DalCommands.ExecuteQuery(ReturnType.DataSet, "select pass,id,[path],user_name,[user],[domain] from tblUser where email=@email", _
                        CommandType.Text, _
                        New Pair("@email", sUser)).Tables(0)

                strPage = "mailbox/index.aspx"

            Case 1
                ' A domain admin signs in with the domain name as the username.
                rsTmp = db.DalCommands.ExecuteQuery(ReturnType.DataSet, "select pass from tbldomain where domain=@email", CommandType.Text, _
                        New Pair("@email", sUser)).Tables(0)
                strPage = "domain/index.aspx"
            Case 2
                ' Only the name "admin" is accepted for a system admin, and the password comes
                ' from the single admin_password config row.
                If sUser <> "admin" Then
                    Globals.EndOut(LangStr.GetFieldValue("user_or_pass_error"))
                End If
                rsTmp = db.DalCommands.ExecuteQuery(ReturnType.DataSet, "select FieldValue from tblConfig where FieldName='admin_password'").Tables(0)
                strPage = "admin/index.aspx"
            Case Else
                Globals.EndOut(LangStr.GetFieldValue("unknow_usertype"))

        End Select

        ' Every branch's query puts the stored password in column 0, so the check compares column
        ' 0 of the first row with the encrypted form of the typed password.
        If rsTmp.Rows.Count = 0 Then
            Globals.EndOut(LangStr.GetFieldValue("user_or_pass_error"))

            Exit Sub
        Else
            If rsTmp.Rows(0).Item(0) <> BrisaTo.DES.Encrypt(strPass, "CHANGEME", "") Then
                Globals.EndOut(LangStr.GetFieldValue("pass_error"))

                Exit Sub
            End If
        End If

        Session.Add("user", sUser)

        If userType = 3 Then
            Dim tPath As String

            ' If the row has no path, one is built from binPath; for example, binPath C:\m, domain
            ' ex.com and user bob give C:\m\mailbox\ex.com\bob.
            tPath = IIf(IsDBNull(rsTmp.Rows(0)("path")), "", rsTmp.Rows(0)("path"))
            If tPath = "" Then tPath = Globals.GetAppSetting("binPath", "") & "\mailbox\" & rsTmp.Rows(0)("domain") & "\" & rsTmp.Rows(0)("user")
            Session.Add("userid", rsTmp.Rows(0)("id"))
            Session.Add("path", tPath)
            Session.Add("username", IIf(IsDBNull(rsTmp.Rows(0)("user_name")), "", rsTmp.Rows(0)("user_name")))
            Session.Add("password", strPass)
            ' The current time is recorded as the last login, keyed by user id for mailboxes and
            ' by domain name for domain admins.
            db.DalCommands.ExecuteNonQuery("update tblUser set last_login='" & Now & "' where id=" & rsTmp.Rows(0)("id"))
        ElseIf userType = 1 Then
            db.DalCommands.ExecuteNonQuery("update tblDomain set last_login='" & Now & "' where domain='" & sUser & "'")
        End If
        Session.Add("user_type", userType)
        ' When the box is checked, both cookies are kept for 365 days; otherwise their expiry is
        ' set to yesterday so the browser drops them.
        If chkSave.Checked Then
            Response.Cookies.Add(New HttpCookie("brisato_user", sUser))
            Response.Cookies.Add(New HttpCookie("user_type", userType))
            Response.Cookies("brisato_user").Expires = Today.AddDays(365)
            Response.Cookies("user_type").Expires = Today.AddDays(365)
        Else
            Response.Cookies("user_type").Expires = Today.AddDays(-1)
            Response.Cookies("brisato_user").Expires = Today.AddDays(-1)
        End If
        ' The target page depends on the user type chosen in the Select.
        Response.Redirect(strPage)
    End Sub

    Private Sub cboUserType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUserType.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' The language is switched from the posted langv and saved in the cookie, then LoadPage
    ''' re-renders every label in the new language.
    ''' </summary>
    Protected Sub ChangeLang()
        LangStr.ChangeLang(Globals.myRequest("langv"))
        Response.Cookies("lang").Value = CInt(Lang)
        Response.Cookies("lang").Expires = Today.AddDays(365)
        LoadPage()
    End Sub
End Class
