Imports System.Data.SqlClient
Imports System.Web.Profile
Imports BrisaTo
Imports Commands = BrisaTo.Commands


''' <summary>
''' Lets an administrator change the admin password kept in the tblConfig row named admin_password.
''' Page_Load fills the labels and button with text from GetFieldValue on the first request only.
''' Button1_Click validates the trimmed inputs, compares the encrypted old password with the stored
''' value, then stores the encrypted new one and passes a success message and the main admin page
''' path to HintTo.
''' </summary>
Public Class Password
    Inherits BelriZo.PageBaseAdmin

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected ReadOnly Property Profile() As DefaultProfile
        Get
            Return CType(Context.Profile, DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            Button1.Text = GetFieldValue("SAVE")
            lblNewPass.Text = GetFieldValue("NEW_PASSWORD")
            lblNewPass2.Text = GetFieldValue("REPEAT_NEW_PASSWORD")
            lblOldPass.Text = GetFieldValue("OLD_PASSWORD")
            lblTitle.Text = GetFieldValue("MODIFY_PASSWORD")
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim old, new1, new2 As String
        old = txtOldPass.Text.Trim
        new1 = txtNewPass1.Text.Trim
        new2 = txtNewPass2.Text.Trim

        ' The checks run in this order and the first failure ends with EndOut: mismatch, then
        ' empty old or new password, then length. new2 needs no empty check because it already
        ' equals new1. For example, old "x" with both new fields "abc12" passes the first two
        ' checks and fails only the length check.
        If Not new1 = new2 Then
            EndOut(GetFieldValue("NEW_PASSWORD_NOT_SAME"))
        ElseIf (old = "") Or (new1 = "") Then
            EndOut(GetFieldValue("NEW_OLD_PASSWORD_REQ"))
        ElseIf new1.Length < 6 Then
            EndOut(GetFieldValue("SA_PASS_LENGTH"))
        Else
            Dim _lc As New LocalDataInterface
            Dim str As String = CStr(_lc.DalCommands.ExecuteQuery(ReturnType.XmlScalar, _
                                                        "select FieldValue from tblconfig where FieldName='admin_password'"))
            ' The stored value and the typed old password are compared as ciphertext, so this call
            ' must use the same arguments as the Encrypt call in the update below, or saved
            ' passwords would stop matching.
            If Not str = BrisaTo.DES.Encrypt(old, "CHANGEME", "") Then
                EndOut(GetFieldValue("OLD_PASSWORD_ERR"))
            Else
                _lc.DalCommands.ExecuteNonQuery( _
                           "update tblConfig Set FieldValue=@FieldValue where FieldName='admin_password'", _
                           CommandType.Text, New Pair("@fieldvalue", BrisaTo.DES.Encrypt(new1, "CHANGEME", "")))
                HintTo(GetFieldValue("MODIFY_PASSWORD_OK"), VPath() & "/admin/main.aspx")
            End If
        End If


    End Sub
End Class
