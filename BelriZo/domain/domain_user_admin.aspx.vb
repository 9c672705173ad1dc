Imports BrisaTo.Fun.[Global]

''' <summary>
''' Lets a domain administrator open one user's mailbox by loading that user's record into session
''' keys and redirecting to the mailbox pages.
''' </summary>
Public Class domain_User_Admin
    Inherits PageBaseDomain

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dal As LocalDataInterface, dt As DataTable
        Dim email As String = Request.QueryString.Item("user")

        email = (email & "@" & Me.DomainName).ToLower()
        If Not IsEmail(email) Then
            Globals.EndOut(Me.GetFieldValue("USER_NOT_EXIST"))
            Exit Sub
        End If

        dal = New LocalDataInterface()
        dt = dal.GetTable("SELECT [id],[path],[user_name],[pass],[user],[domain] FROM tblUser where email=@email", CommandType.Text, New Pair("@email", email))
        If dt.Rows.Count = 0 Then
            Globals.EndOut(Me.GetFieldValue("USER_NOT_EXIST"))
            Exit Sub
        End If

        ' A null or empty stored path falls back to binPath\mailbox\<domain>\<user>, built from
        ' the row's own domain and user columns.
        Dim upath As String = IIf(IsDBNull(dt.Rows(0).Item("path")), "", dt.Rows(0).Item("path"))
        If upath = "" Then upath = Globals.GetAppSetting("binPath", "") & "\mailbox\" & dt.Rows(0).Item("domain") & "\" & dt.Rows(0).Item("user")
        Session.Add("admin_user_path", upath)
        ' The stored password is decrypted before it goes into the session.
        Session.Add("admin_user_password", BrisaTo.DES.Decrypt(dt.Rows(0).Item("pass"), "CHANGEME", ""))
        Session.Add("admin_userid", dt.Rows(0).Item("id"))
        Session.Add("admin_email", email)
        Session.Add("admin_username", IIf(IsDBNull(dt.Rows(0).Item("user_name")), "", dt.Rows(0).Item("user_name")))
        Response.Redirect("../mailbox/index.aspx")
    End Sub

End Class
