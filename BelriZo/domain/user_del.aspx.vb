Imports BrisaTo.Fun.[Global]

''' <summary>
''' Deletes one domain user: it looks up the id and mailbox path, runs the deleteuser stored
''' procedure, then removes the mailbox folder.
''' </summary>
Public Class user_del
    Inherits PageBaseDomain

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用
        '请不要使用代码编辑器修改它。
        '可能导致严重的错误。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dr As SqlClient.SqlDataReader,path As String
        Dim dal As New LocalDataInterface,id As Long
        Dim email As String = Request("user")

        ' An empty "user" value ends output with USERNAME_REQ; otherwise the page's domain is
        ' appended, and unlike the admin page the address is not lowercased.
        If email = "" Then
            Globals.EndOut(Me.GetFieldValue("USERNAME_REQ"))
        Else
            email = email & "@" & Me.DomainName
        End If
        If Not IsEmail(email) Then
            Globals.EndOut(Me.GetFieldValue("INVALID_EMAIL"))
        End If

        dr = dal.GetReader( "select id,path from tbluser where email=@email",CommandType.Text,New Pair("@email",email))
        If dr.Read = True Then
            id = dr("id")
            path = IIf(IsDBNull(dr("path")),"",dr("path"))
        Else
            Globals.EndOut(Me.GetFieldValue("USERNAME_NOT_EXISTED") & " (" & email & ")")
        End If

        dr.Close()
        dr = Nothing
        If path = "" Then path = Globals.GetAppSetting("binPath", "") & "\mailbox\" & Me.DomainName & "\" & email.Substring(0, email.IndexOf("@"))

        ' If the stored procedure fails, the outer handler reports DELETE_FAILED and no folder is
        ' touched. The inner handler covers the folder step after the record is gone, so a failure
        ' there is reported as DELETE_USER_HALF.
        Try
            dal.DalCommands.ExecuteNonQuery("deleteuser",CommandType.StoredProcedure,
                                            New Pair("@id",id),
                                            New Pair("@email",email))

            Try
                ' Doubled backslashes are collapsed and a trailing one trimmed, so the last
                ' segment can be compared with the user name.
                path = path.Replace("\\","\")
                If path.Length > 2 And IO.Directory.Exists(path) Then
                    If path.Substring(path.Length - 1) = "\" Then path = path.Substring(0,path.Length - 1)
                    Dim pos As Integer = path.LastIndexOf("\")
                    If pos > 0 Then
                        If path.Substring(pos + 1) = email.Substring(0,email.IndexOf("@")) Then
                            IO.Directory.Delete(path,True)
                        End If
                    End If
                End If
                ' DELETE_OK is shown even when no folder matched or existed.
                Globals.HintTo(Me.GetFieldValue("DELETE_OK"),Globals.VPath & "/domain/user_list.aspx")
            Catch ex As Exception
                Globals.HintTo(Me.GetFieldValue("DELETE_USER_HALF") & ": " & path & "/" & ex.Message,Globals.VPath & "/domain/user_list.aspx")
            End Try
        Catch ex As Exception
            Globals.EndOut(Me.GetFieldValue("DELETE_FAILED") & ": " & ex.Message)
        End Try
    End Sub
End Class
