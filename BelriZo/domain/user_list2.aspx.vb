' Lists the domain's user names as links to user_edit.aspx, 200 per page and ten per table row,
' with a drop-down for jumping between pages. Page_Load loads all user names of the domain and
' works out the page count and the current page. It writes that page's slice into ltrUsers as raw
' HTML, pads the last row, and builds the summary and page selector in ltrPage.
Imports System.Web
Imports System.Web.SessionState

Public Class user_list2
    Inherits PageBaseDomain

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ltrUsers As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltrPage As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property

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

    Private Sub InitLocal()
        If Not IsPostBack Then
            lblTitle.Text = Me.GetFieldValue("USER_LIST_2")
        End If
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oLocal As New LocalDataInterface
        Dim i, s, t As Integer
        Dim pages As Integer
        InitLocal()
        Dim iPage As Integer
        ' A non-numeric page value leaves iPage at 0, which the next line turns into page 1.
        If Request("page") <> "" Then
            If IsNumeric(Request("page")) Then
                iPage = CInt(Request("page"))
            End If
        End If
        If iPage <= 0 Then iPage = 1
        Dim tbl As DataTable
        tbl = oLocal.GetTable("select [user] from tblUser where [domain]='" & Replace(DomainName, "'", "''") & "' order by [user]")
        ' The page count rounds up. For 450 users, 450 \ 200 = 2 differs from 2.25, so there are 3
        ' pages; 400 users give exactly 2.
        pages = tbl.Rows.Count \ 200
        If pages <> tbl.Rows.Count / 200 Then pages += 1
        ' A page past the end is pulled back to the last page. With no users, pages is 0 and iPage
        ' stays 1.
        If iPage > pages And pages > 0 Then iPage = pages
        s = (iPage - 1) * 200
        t = s + 200 - 1
        Me.ltrUsers.Text = "<table border=0 cellpadding=3>"
        Dim c As Int32
        If tbl.Rows.Count = 0 Then
            ltrUsers.Text &= "<td>" & Me.GetFieldValue("NO_USERS") & "&nbsp;&nbsp;<a href=user_edit.aspx>" & Me.GetFieldValue("NEW_USER") & "</a></td><td>&nbsp;&nbsp;</td>" & vbCrLf
        Else
            ' s to t spans 200 indexes, and page 3 covers 400 to 599. The loop stops at the last
            ' row, so 450 users end at index 449.
            For i = s To t
                ' c counts cells in the current table row and is reset after ten, so a new tr
                ' opens every ten users.
                If (c Mod 10) = 0 Then
                    ltrUsers.Text &= "<tr>"
                End If
                Dim sUser As String = Convert.ToString(tbl.Rows(i).Item("user"))
                ' The name is URL-encoded and then attribute-encoded for the link target, and
                ' HTML-encoded for the link text.
                ltrUsers.Text &= "<td><a href=""user_edit.aspx?user=" & HttpUtility.HtmlAttributeEncode(HttpUtility.UrlEncode(sUser)) & """>" & HttpUtility.HtmlEncode(sUser) & "</a></td><td>&nbsp;&nbsp;</td>" & vbCrLf
                c = c + 1
                If (c Mod 10) = 0 Then
                    ltrUsers.Text &= "</tr>"
                    c = 0
                End If
                If i = tbl.Rows.Count - 1 Then Exit For
            Next
        End If
        'fill with table
        If (c Mod 10) <> 0 Then
            For i = 1 To 10 - c
                ltrUsers.Text &= "<td>&nbsp;</td><td>&nbsp;</td>" & vbCrLf
            Next
            ltrUsers.Text &= "</tr>"
        End If
        ltrUsers.Text &= "</table>"

        ' The format text receives total users, current page, page count and page size as
        ' placeholders 0 to 3.
        ltrPage.Text = String.Format(Me.GetFieldValue("USER_LIST_2_INFO"), tbl.Rows.Count, iPage, pages, 200)
        ltrPage.Text &= "&nbsp;&nbsp;<select name=""menu1"" onChange=""MM_jumpMenu('self',this,0)"">"
        For i = 1 To pages
            ' Each option links to this page with its number, and the current page is preselected.
            ltrPage.Text &= "<option value=""user_list2.aspx?page=" & CStr(i) & """" & IIf(i = iPage, " selected", "") & ">" & Me.GetFieldValue("PAGE") & " " & i & "</option>"
        Next
        ltrPage.Text &= "</select>"
        tbl = Nothing
        oLocal = Nothing
    End Sub

End Class
