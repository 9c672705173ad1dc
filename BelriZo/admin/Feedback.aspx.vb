Public Partial Class admin_Feedback
    Inherits BelriZo.PageBaseAdmin

    ''' <summary>
    ''' The load handler is empty, so this page runs no code of its own when it loads.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
