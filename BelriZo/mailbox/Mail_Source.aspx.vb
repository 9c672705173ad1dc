Public Class Mail_Source
    Inherits PageBaseMailbox
#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此方法调用
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Writes the raw message folder/id of the user's store (read.aspx links here) as plain text.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim file As String = Path & "\" & CLng(Request("folder")) & "\" & CLng(Request("id")) & ".eml"
        If Not IO.File.Exists(file) Then EndOut(GetFieldValue("NOT_EXIST"))
        Response.ContentType = "text/plain"
        Response.WriteFile(IO.Path.GetFullPath(file))
        Response.End()
    End Sub

End Class
