Imports BrisaTo.DES
Imports System.Data.SqlClient
Imports BelriZo.DiskModule
Imports BelriZo.Globals
Imports System.IO

Public Class Disk_Share_Send
    Inherits PageBaseMailbox

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此过程调用。
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ld As New LocalDataInterface
        Dim dr As SqlDataReader
        Dim id = Request("id")
        ' An empty or absent id is passed to EndOut with an error message before any query is run.
        If id = "" Then
            EndOut("参数丢失！")
        End If
        ' The lookup matches on both the guid and the current UserID, so only a share record owned
        ' by the logged-in user is found.
        dr = ld.GetReader("select * from tblShareFile where guid=@guid and u_id=" & UserID, CommandType.Text, _
                            New Pair("@guid", id))
        Dim url As String
        If dr.Read Then
            ' The id put in the link is the encrypted form of the guid, so disk_share_down.aspx
            ' receives that encrypted value rather than the raw guid.
            id = Encrypt(id, "CHANGEME", "")
            url = "http://" & Request.ServerVariables("http_host") & Page.ResolveUrl("disk_share_down.aspx") & "?id=" & id
            ' The deadline shown is createdate plus 7 days; a record created on day 1 of a month
            ' shows day 8.
            Dim body As String = "我已共享文件 " & IO.Path.GetFileName(dr("filepath")) & ", 请在" & DateAdd(DateInterval.Day, 7, CDate(dr("createdate"))) & "前访问下面的链接下载此文件: <a href=""" & url & """>" & url & "</a>"
            ' The reader is closed before Response.Redirect, because Redirect ends the response
            ' and the reader would otherwise stay open.
            dr.Close()
            Response.Redirect(VPath() & "/mailbox/compose.aspx?act=new&useHtmlTag=on&headersubject=" & Server.UrlEncode("共享文件") & "&message=" & Server.UrlEncode(body))
        Else
            EndOut("无效ID")
        End If
    End Sub

End Class
