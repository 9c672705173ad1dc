Public Class Queue
    Inherits PageBaseAdmin

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Grid1.SQLStr = "select c.E_ID AS [" & Me.GetFieldValue("EX_MAIL_ID") & "],c.Id AS [" & Me.GetFieldValue("EX_RCPT_ID") & "]" & _
            ",b.email as [" & Me.GetFieldValue("FROM") & "],c.Rcpt AS [" & Me.GetFieldValue("MAIL_TO") & "]" & _
            ",c.SendCnt AS [" & Me.GetFieldValue("SEND_CNT") & "],c.Failed AS [" & Me.GetFieldValue("FAILED") & "]" & _
            ",c.isTrying AS [" & Me.GetFieldValue("SENDING") & "],a.Create_Date AS [" & Me.GetFieldValue("CREATE_DATE") & "]" & _
            ",c.Last_Send AS [" & Me.GetFieldValue("LAST_SEND") & "],c.Next_Send AS [" & Me.GetFieldValue("NEXT_SEND") & "]" & _
            ",c.Last_Err AS [" & Me.GetFieldValue("LAST_ERR") & "] from tblExMail as a inner join tblUser as b on a.u_id=b.id " & _
            "left join tblExRcpt as c on a.id=c.e_id"
    End Sub

End Class
