' Shows and edits the signed-in mailbox user's personal profile. On the first request Page_Load
' fills the captions from GetFieldValue lookups, builds the gender, marital and date lists, then
' reads the user's tbluser row by UserID into the controls. On a postback it either returns to
' setup.aspx for a cancel, or builds a birthday from the three date lists, writes every field back
' with one parameterized update, refreshes the session user name and redirects to setup.aspx. The
' lists must be filled before the stored values are selected, since SelectedValue can only pick an
' item that already exists.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class user_info
    Inherits PageBaseMailbox

#Region " Web 窗体设计器生成的代码 "


    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' InitializeComponent is empty, so this handler does no work of its own before Load.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Dim db As New LocalDataInterface
        ' Only the first request fills the page. A postback of either Cancel button leaves for
        ' setup.aspx, as the buttons' goBack() does; every other postback takes the save branch.
        If Not Me.IsPostBack Then
            ' The title joins the user's email with a localized heading; each caption below is a
            ' text looked up by key through GetFieldValue.
            lblTitle.Text = Me.Email & ": " & Me.GetFieldValue("PERSONAL_INFO")
            lblEdit.Text = Me.GetFieldValue("EDIT")
            lblAddress.Text = Me.GetFieldValue("ADDRESS")
            lblBirthday.Text = Me.GetFieldValue("BIRTHDAY")
            lblContury.Text = Me.GetFieldValue("COUNTRY")
            lblDept.Text = Me.GetFieldValue("DEPT")
            lblEducation.Text = Me.GetFieldValue("EDUCATION")
            lblFax.Text = Me.GetFieldValue("FAX")
            lblIDNo.Text = Me.GetFieldValue("IDNO")
            lblMarried.Text = Me.GetFieldValue("MARITAL")
            lblMobile.Text = Me.GetFieldValue("MOBILE")
            lblName.Text = Me.GetFieldValue("NAME")
            lblPosition.Text = Me.GetFieldValue("JOB_POSITION")
            lblProvince.Text = Me.GetFieldValue("PROVINCE")
            lblSex.Text = Me.GetFieldValue("SEX")
            lblTel.Text = Me.GetFieldValue("TEL")
            lblZip.Text = Me.GetFieldValue("ZIP")

            ' goBack() runs in the browser when the first Cancel button is clicked.
            btnCancel.OnClientClick = "goBack()"
            '初始化前后端控件
            With cboGender
                .Items.Clear()
                ' The unknown choice carries an empty value so it can be told apart from a real
                ' gender; the others are the values of the gender bit.
                .Items.Add(New ListItem(Me.GetFieldValue("UNKNOW"), ""))
                .Items.Add(New ListItem(Me.GetFieldValue("MALE"), "1"))
                .Items.Add(New ListItem(Me.GetFieldValue("FEMALE"), "0"))
            End With
            ' Marital status is stored as these words; a stored word missing from this list is
            ' added during load.
            With cboMarital
                .Items.Clear()
                .Items.Add(New ListItem(Me.GetFieldValue("UNKNOW"), ""))
                .Items.Add(New ListItem(Me.GetFieldValue("MARITAL_SINGLE"), "single"))
                .Items.Add(New ListItem(Me.GetFieldValue("MARITAL_MARRIED"), "married"))
                .Items.Add(New ListItem(Me.GetFieldValue("MARITAL_DIVORCED"), "divorced"))
            End With
            btnOK.Text = Me.GetFieldValue("OK")
            btnCancel.Text = Me.GetFieldValue("CANCEL")
            ' The second pair of buttons reuses the captions of the first.
            btnCancel2.Text = btnCancel.Text
            btnOK2.Text = btnOK.Text
            '初始化下拉框
            Dim idx As Integer
            ' Years run from 1900 to 2050; both birthday branches below replace the selection made
            ' here.
            For idx = 1900 To 2050
                cboYear.Items.Add(idx)
            Next
            cboYear.SelectedValue = "1980"
            ' Items are plain numbers without zero padding, so Month() and Day() results such as 3
            ' match the item "3". The day list always holds 31 days whatever the month, and the
            ' date check on save catches impossible dates.
            For idx = 1 To 12
                cboMonth.Items.Add(idx)
            Next
            For idx = 1 To 31
                cboDay.Items.Add(idx)
            Next
            '从数据库取得用户资料，并设置到前端
            Dim dtUser As DataTable
            ' Every field below reads row 0, so the user's row has to be present.
            dtUser = db.GetTable("select * from tbluser where id=" & Me.UserID)
            '姓名
            Me.txtUsername.Text = Globals.CheckNull(dtUser.Rows(0).Item("user_name"))
            '身分证号
            Me.txtCardID.Text = Globals.CheckNull(dtUser.Rows(0).Item("id_no"))
            '性别
            If IsDBNull(dtUser.Rows(0).Item("gender")) Then
                ' A null gender selects the unknown item, whose value is empty.
                Me.cboGender.SelectedValue = ""
            Else
                ' A True bit selects "1" (male), and False selects "0".
                Me.cboGender.SelectedValue = IIf(dtUser.Rows(0).Item("gender"), 1, 0)
            End If
            '生日
            If IsDBNull(dtUser.Rows(0).Item("birthday")) Then
                ' A missing birthday shows as 1900/1/1, the same date the save uses as its
                ' fallback.
                Me.cboYear.SelectedValue = "1900"
                Me.cboMonth.SelectedValue = "1"
                Me.cboDay.SelectedValue = "1"
            Else
                ' For example, a stored date of 1985-03-07 selects year 1985, month 3 and day 7.
                Me.cboYear.SelectedValue = Year(dtUser.Rows(0).Item("birthday"))
                Me.cboMonth.SelectedValue = Month(dtUser.Rows(0).Item("birthday"))
                Me.cboDay.SelectedValue = Day(dtUser.Rows(0).Item("birthday"))
            End If

            '婚姻状况
            If IsDBNull(dtUser.Rows(0).Item("marital")) Then
                Me.cboMarital.SelectedValue = ""
            Else
                ' Setting SelectedValue to a value with no matching item throws. The catch then
                ' adds the stored word as a new item and selects it, so the value stays visible
                ' and is saved back unchanged.
                Try
                    Me.cboMarital.SelectedValue = dtUser.Rows(0).Item("marital")
                Catch ex As Exception
                    Me.cboMarital.Items.Add(dtUser.Rows(0).Item("marital"))
                    Me.cboMarital.SelectedValue = dtUser.Rows(0).Item("marital")
                End Try
            End If
            '居住国家
            Me.txtCountry.Text = Globals.CheckNull(dtUser.Rows(0).Item("country"))
            '居住省份
            Me.txtProvince.Text = Globals.CheckNull(dtUser.Rows(0).Item("province"))
            '连络地址
            Me.txtAddress.Text = Globals.CheckNull(dtUser.Rows(0).Item("addr"))
            '邮编
            Me.txtZip.Text = Globals.CheckNull(dtUser.Rows(0).Item("postal"))
            '学历
            Me.txtEducation.Text = Globals.CheckNull(dtUser.Rows(0).Item("Education"))
            '电话
            Me.txtTel.Text = Globals.CheckNull(dtUser.Rows(0).Item("phone"))
            '手机
            Me.txtMobile.Text = Globals.CheckNull(dtUser.Rows(0).Item("mobile"))
            '传真
            Me.txtFax.Text = Globals.CheckNull(dtUser.Rows(0).Item("fax"))
            '职位
            Me.txtPosition.Text = Globals.CheckNull(dtUser.Rows(0).Item("pos"))
            '部门
            Me.txtDept.Text = Globals.CheckNull(dtUser.Rows(0).Item("dept"))

        Else
            ' A button's name appears in the posted form only when that button was clicked.
            ' Redirect ends the response, so the save below does not run for a cancel.
            If Request.Form(btnCancel.UniqueID) <> "" Or Request.Form(btnCancel2.UniqueID) <> "" Then Me.Response.Redirect("setup.aspx")
            '保存修改的数据
            Dim birthDate As Date
            ' The date is built as year/month/day. For example, "1985/2/30" fails IsDate and falls
            ' back to 1900/01/01, while "1985/2/28" parses.
            If IsDate(cboYear.SelectedValue & "/" & cboMonth.SelectedValue & "/" & cboDay.SelectedValue) Then
                birthDate = CDate(cboYear.SelectedValue & "/" & cboMonth.SelectedValue & "/" & cboDay.SelectedValue)
            Else
                birthDate = CDate("1900/01/01")
            End If
            ' All columns are overwritten, so an empty text box stores an empty string. Gender
            ' stores DBNull when the unknown item at index 0 is chosen, but an unknown marital
            ' status stores its empty value.
            db.DalCommands.ExecuteNonQuery( _
                  "update tblUser set " & _
                  "user_name=@user_name," & _
                  "id_no=@id_no," & _
                  "gender=@gender," & _
                  "birthday=@birthday," & _
                  "marital=@marital," & _
                  "country=@country," & _
                  "province=@province," & _
                  "addr=@addr," & _
                  "postal=@postal," & _
                  "phone=@tel," & _
                  "mobile=@mobile," & _
                  "fax=@fax," & _
                  "pos=@pos," & _
                  "dept=@dept," & _
                  "education=@education" & _
                  " where id=" & Me.UserID, _
                  CommandType.Text _
                  , New Pair("@user_name", Me.txtUsername.Text) _
                  , New Pair("@id_no", Me.txtCardID.Text) _
                  , New Pair("@gender", IIf(Me.cboGender.SelectedIndex = 0, DBNull.Value, Me.cboGender.SelectedValue)) _
                  , New Pair("@birthday", birthDate) _
                  , New Pair("@marital", Me.cboMarital.SelectedValue) _
                  , New Pair("@country", Me.txtCountry.Text) _
                  , New Pair("@province", Me.txtProvince.Text) _
                  , New Pair("@addr", Me.txtAddress.Text) _
                  , New Pair("@postal", Me.txtZip.Text) _
                  , New Pair("@tel", Me.txtTel.Text) _
                  , New Pair("@mobile", Me.txtMobile.Text) _
                  , New Pair("@fax", Me.txtFax.Text) _
                  , New Pair("@dept", Me.txtDept.Text) _
                  , New Pair("@education", Me.txtEducation.Text) _
                  , New Pair("@pos", Me.txtPosition.Text))
            ' Refreshes the name kept in the session so that later pages see the edited one.
            Session("username") = Me.txtUsername.Text
            Me.Response.Redirect("setup.aspx")
        End If
    End Sub


    ''' <summary>
    ''' Cancel is handled in Page_Load, which runs before the postback click events, so this handler
    ''' has nothing to do.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub
End Class
