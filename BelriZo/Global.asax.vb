Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' The application class. Only Application_BeginRequest does work: it sends a request whose path
''' differs in case from its file to that file.
''' </summary>
Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Web 窗体设计器生成的代码 "

    ''' <summary>
    ''' The constructor only sets up the designer's component container.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '该调用是 Web 窗体设计器所必需的。
        InitializeComponent()
    End Sub

    '为 Web 窗体设计器所必需
    Private components As System.ComponentModel.IContainer

    '该调用是 Web 窗体设计器所必需的。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序启动时激发
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话开始时激发
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 在每个请求开始时激发
        ' Links spell some pages in another case than their file: such a request goes to the file.
        Dim file As String = Request.PhysicalPath
        Dim folder As String = IO.Path.GetDirectoryName(file)
        If IO.File.Exists(file) OrElse Not IO.Directory.Exists(folder) Then Return
        For Each f As String In IO.Directory.GetFiles(folder)
            If String.Compare(IO.Path.GetFileName(f), IO.Path.GetFileName(file), True) = 0 Then
                Dim url As String = Request.FilePath
                Context.RewritePath(url.Substring(0, url.LastIndexOf("/") + 1) & IO.Path.GetFileName(f), Request.PathInfo, Request.Url.Query.TrimStart("?"c))
                Return
            End If
        Next
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' 在尝试使用请求时激发。
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' 在错误发生时激发。
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在会话结束时激发。
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' 在应用程序结尾激发。
    End Sub

End Class
