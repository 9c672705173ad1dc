Partial Class Password2
    Inherits PageBaseDomain

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load, so InitializeComponent has finished before any label or button is
    ''' filled.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置用户代码以初始化页面
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Captions are filled only on the first request, since the page keeps them across postbacks.
    ''' The permission check below runs on every request, including the postback that carries the OK
    ''' click.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim data As LocalDataInterface
        data = New LocalDataInterface

        If Not IsPostBack Then
            lblTitle.Text = Me.GetFieldValue("MODIFY_PASSWORD")
            lblNewPass.Text = Me.GetFieldValue("NEW_PASSWORD")
            lblNewPass2.Text = Me.GetFieldValue("REPEAT_NEW_PASSWORD")
            lblOldPass.Text = Me.GetFieldValue("OLD_PASSWORD")

            Button1.Text = Me.GetFieldValue("OK")
            btnCancel.Text = Me.GetFieldValue("CANCEL")
        End If

        ' Reads the enable_changepass column of this domain's tblDomain row and casts it to
        ' Boolean. A false value sends the forbidden message through EndOut.
        If Not CType(data.GetValue("select enable_changepass from tblDomain where domain='" + Me.DomainName + "'"), Boolean) Then
            EndOut(Me.GetFieldValue("MODIFY_PASSWORD_FORBIDDEN"))
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim oldPass As String
        Dim newPass As String

        oldPass = txtOldPass.Text.Trim
        newPass = txtPass.Text.Trim
        ' Checks run in order: both fields filled, then new-password length, then the
        ' confirmation. All values are trimmed first, so a 7-character entry padded with spaces
        ' passes the 6 to 16 length check.
        If oldPass = "" Or newPass = "" Then
            EndOut(Me.GetFieldValue("NEW_OLD_PASSWORD_REQ"))
        ElseIf newPass.Length < 6 Or newPass.Length > 16 Then
            EndOut(Me.GetFieldValue("DA_PASS_LENGTH"))
        ElseIf newPass.ToLower <> txtPass2.Text.Trim.ToLower Then
            EndOut(Me.GetFieldValue("NEW_PASSWORD_NOT_SAME"))
        End If
        Dim data As LocalDataInterface
        data = New LocalDataInterface

        ' The typed old password is encrypted with the same DES call and key used when saving. The
        ' result is compared with the stored pass value, so the stored value is not decrypted
        ' here.
        If BrisaTo.DES.Encrypt(oldPass, "CHANGEME", "") <> data.GetValue("select pass from tblDomain where domain='" + Me.DomainName + "'") Then
            EndOut(Me.GetFieldValue("OLD_PASSWORD_ERR"))
        Else
            ' The new password is stored with the same encryption, so the comparison above works
            ' on the next change.
            data.DalCommands.ExecuteNonQuery("Update tblDomain set pass=@pass where domain=@domain", CommandType.Text, New Pair("@pass", BrisaTo.DES.Encrypt(newPass, "CHANGEME", "")), New Pair("@domain", Me.DomainName))
            data = Nothing
            HintTo(Me.GetFieldValue("MODIFY_PASSWORD_OK"), VPath() + "/domain/main.aspx")
        End If
    End Sub
End Class
