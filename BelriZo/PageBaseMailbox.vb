''' <summary>
''' Base page that, on load, fills the public Email, UserID, Path and Username fields and the domain
''' of the mailbox from session state. With no session user, the request is redirected to the
''' urlHome app setting, or to login.aspx if that setting is unset. Types 1 and 2 must carry
''' admin_email and read the admin_* keys; the domain is the text after '@' ('name@host' gives
''' 'host'), and the request ends as an invalid action unless it equals admin_domain or the session
''' user. Type 3 reads its own keys without that check, and other types end with a type-error
''' message. Password returns admin_user_password for any session not of type 3.
''' </summary>
Public Class PageBaseMailbox
    Inherits PageBase
    Public Email, Path, Username As String
    Public UserID As Long
    Private _DomainName As String
    Public ReadOnly Property Password() As String
        Get
            ' An administrator's view of a mailbox keeps that mailbox's password apart.
            If Session("user_type") <> 3 Then Return Session("admin_user_password")
            Return Session("password")
        End Get
    End Property
    Property DomainName() As String
        Get
            Return _DomainName
        End Get
        Set(ByVal Value As String)
            _DomainName = Value
        End Set
    End Property
    Private Sub Page_Load1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Session("user") Is Nothing Then
            EndTo(Me("NO_SESSION"), VPath() + "/" + GetAppSetting("urlHome", "login.aspx"), True)
        Else
            If Session("user_type") = 1 Or Session("user_type") = 2 Then
                If Session("admin_email") Is Nothing Then
                    EndTo(Me("NO_SESSION"), VPath() + "/" + GetAppSetting("urlHome", "login.aspx"), True)
                Else
                    Email = Session("admin_Email")
                    UserID = Session("admin_userid")
                    Path = Session("admin_user_path")
                    Username = Session("admin_username")
                    _DomainName = Email.Substring(Email.IndexOf("@") + 1)

                    If _DomainName <> Session("admin_domain") And _DomainName <> Session("user") Then
                        EndOut(Me("INVALID_ACTION"))
                    End If
                End If
            ElseIf Session("user_type") = 3 Then  '普通用户，不验证域名是否对应
                Email = Session("user")
                UserID = Session("userid")
                Path = Session("path")
                Username = Session("username")
                _DomainName = Email.Substring(Email.IndexOf("@") + 1)
            Else
                EndOut(String.Format(Me("USER_TYPE_ERR"), GetUserTypeName(Session("USER_TYPE"))))
            End If
        End If
    End Sub

End Class
