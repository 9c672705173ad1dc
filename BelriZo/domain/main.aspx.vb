''' <summary>
''' The domain administrator's start page, also shown in the menu frame: a link to each page of
''' the domain's administration.
''' </summary>
Public Class Main2
    Inherits PageBaseDomain

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ltrMenu As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list is read as pairs of a language key and a page, so no URL may contain a comma.
        Dim links() As String = Split("USER_LIST_2,user_list2.aspx,QUERY,User_List.aspx,NEW_USER,user_edit.aspx,REC_SEND_LIMIT,domain_limit.aspx," & _
            "PROFILE,com_info.aspx,MODIFY_PASSWORD,Password.aspx,INBOUND_FILTER,filter.aspx?inbound=1,OUTBOUND_FILTER,filter.aspx?inbound=0," & _
            "BROAD_MESSAGE,message.aspx,LOGOUT,../login.aspx?act=logout", ",")
        Dim i As Integer
        lblTitle.Text = GetFieldValue("DOMAIN_ADMIN_TITLE")
        ' Step 2 walks the pairs: i = 0 gives USER_LIST_2 with user_list2.aspx.
        For i = 0 To UBound(links) Step 2
            ' LOGOUT opens in the top window to leave the frames; every other link loads in the
            ' frame named main.
            ltrMenu.Text &= "<li><a href=""" & links(i + 1) & """ target=""" & IIf(links(i) = "LOGOUT", "_top", "main") & """>" & GetFieldValue(links(i)) & "</a></li>" & vbCrLf
        Next
    End Sub
End Class
