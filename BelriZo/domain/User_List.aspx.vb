Imports System.Web.UI.WebControls

''' <summary>
''' Lists the users of the current domain in a paged grid and offers a search form built from a
''' table of field pairs. On first load the page fills the sort list and writes one HTML filter row
''' per field into Literal1, then binds an unfiltered query ordered by user. Button2 swaps the grid
''' for the search panel. btnFind reads each row's operator and value from the request, turns them
''' into WHERE conditions through RelValue, and rebinds through CreateSQL and BindSQL, which hides
''' the panel again. FIELDS is shared by the form builder and the search handler, so both walk the
''' same pairs in the same order.
''' </summary>
Public Class User_List
    Inherits PageBaseDomain
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''lblQuery 控制项
    '''</summary>
    Protected WithEvents lblQuery As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Literal1 控制项
    '''</summary>
    Protected WithEvents Literal1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblOrderBy 控制项
    '''</summary>
    Protected WithEvents lblOrderBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cboOrder 控制项
    '''</summary>
    Protected WithEvents cboOrder As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkDesc 控制项
    '''</summary>
    Protected WithEvents chkDesc As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnFind 控制项
    '''</summary>
    Protected WithEvents btnFind As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlFind 控制项
    '''</summary>
    Protected WithEvents pnlFind As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Button2 控制项
    '''</summary>
    Protected WithEvents Button2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DataGrid1 控制項。
    '''</summary>
    Protected WithEvents DataGrid1 As Global.BelriZo.UGrid

    '''<summary>
    '''Form1 控制項
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile 屬性。
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance 屬性。
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.BelriZo.Global
        Get
            Return CType(Me.Context.ApplicationInstance, Global.BelriZo.Global)
        End Get
    End Property

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '設計工具需要這個呼叫。
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Pairs of label key and tblUser column name, read two at a time; the 20 entries give 10
    ''' searchable fields. The column name also becomes the suffix of the form inputs R_x and v_x
    ''' and the value of the sort list items.
    ''' </summary>
    Dim FIELDS() As String = Split("USERNAME,user,NAME,user_name,DEPT,dept,SIZE,size,NET_DISK_SIZE,disk_size,CREATE_DATE,create_date,LAST_LOGIN,last_login,ENABLED,enabled,SEND_LIMIT,sendLimit,RECEIVE_LIMIT,receiveLimit", ",")
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Registered before the postback exit so the delete confirmation text is present on every
        ' request, postbacks included.
        Page.ClientScript.RegisterHiddenField("_DEL_CONFIRM", GetFieldValue("DEL_USER_CONFIRM"))
        If IsPostBack Then Exit Sub

        btnFind.Text = GetFieldValue("QUERY")
        Button2.Text = GetFieldValue("QUERY")
        lblOrderBy.Text = GetFieldValue("ORDER_BY")
        chkDesc.Text = GetFieldValue("DESC")
        lblQuery.Text = GetFieldValue("QUERY")

        Dim i As Integer

        ' For i = 0, 2, 4 the row class is TableLine1, TableLine2, TableLine1, because (i \ 2) Mod
        ' 2 alternates.
        For i = 0 To UBound(FIELDS) Step 2
            cboOrder.Items.Add(New ListItem(GetFieldValue(FIELDS(i)), FIELDS(i + 1)))
            Literal1.Text += "          <tr class=""TableLine" & IIf(((i \ 2) Mod 2) = 0, "1", "2") & """>"
            Literal1.Text += "            	<td>" & GetFieldValue(FIELDS(i)) & "</td><td>" & vbCrLf
            Literal1.Text += "            		<select name=""R_" & FIELDS(i + 1) & """ class=""SmallSelect"">"
            Literal1.Text += "            			<option value=""0"">" & GetFieldValue("EQUAL") & "</option>"
            Literal1.Text += "            			<option value=""1"">" & GetFieldValue("MORE_THAN") & "</option>"
            Literal1.Text += "            			<option value=""2"">" & GetFieldValue("LESS_THAN") & "</option>"
            Literal1.Text += "            			<option value=""3"">" & GetFieldValue("NOT_LESS_THAN") & "</option>"
            Literal1.Text += "            			<option value=""4"">" & GetFieldValue("NOT_MORE_THAN") & "</option>"
            Literal1.Text += "            			<option value=""5"">" & GetFieldValue("NOT_EQUAL") & "</option>"
            Literal1.Text += "            			<option value=""6"">" & GetFieldValue("BEGIN_AS") & "</option>"
            ' The option values 0 to 8 are the Rel codes that RelValue understands; "include" (7)
            ' is preselected.
            Literal1.Text += "            			<option value=""7"" selected>" & GetFieldValue("INCLUDE") & "</option>"
            Literal1.Text += "            			<option value=""8"">" & GetFieldValue("END_AS") & "</option>"
            Literal1.Text += "            		</select>" & vbCrLf
            Literal1.Text += "<INPUT name='v_" & FIELDS(i + 1) & "' type=""text"" size=""30"" class=""SmallInput"">"
            Literal1.Text += "</td></tr>"
            Literal1.Text += vbCrLf
        Next
        ' The first load shows every user of the domain, sorted by the user column.
        BindSQL(CreateSQL("", "[user]"))
    End Sub
    ''' <summary>
    ''' Column aliases are the localized labels, so the grid headers and BindSQL's column lookups
    ''' depend on GetFieldValue returning the same text. The domain name has its quotes doubled, and
    ''' Where and Order are appended only when they are not empty.
    ''' </summary>
    Private Function CreateSQL(ByVal Where As String, ByVal Order As String)
        CreateSQL = "select [User] as [" & GetFieldValue("USERNAME") & "] ,user_name as [" & GetFieldValue("NAME") & "],dept as [" & GetFieldValue("DEPT") & "]" & _
        ",[size] as [" & GetFieldValue("SIZE") & "],[used] as [" & GetFieldValue("USED") & "],[disk_size] as [" & GetFieldValue("NET_DISK_SIZE") & "]" & _
        ",[create_date] as [" & GetFieldValue("CREATE_DATE") & "],[last_login] [" & GetFieldValue("LAST_LOGIN") & "]" & _
        ",enabled as [" & GetFieldValue("ENABLED") & "],sendLimit as [" & GetFieldValue("SEND_LIMIT") & "],ReceiveLimit as [" & GetFieldValue("RECEIVE_LIMIT") & "]" & _
        ",'' as [" & SQLFieldName(GetFieldValue("ACTION")) & "] from tblUser where [domain]='" & Replace(DomainName, "'", "''") & "'" & _
        IIf(Where <> "", " and " & Where, "") & _
        IIf(Order <> "", " order by " & Order, "")
    End Function
    ''' <summary>
    ''' Column indexes follow the select list: User is 0, then user_name, dept, size, used,
    ''' disk_size, create_date, last_login, enabled, sendLimit and ReceiveLimit, which puts the
    ''' empty action column at 11.
    ''' </summary>
    Private Sub BindSQL(ByVal SQL As String)
        Dim cs As UGrid.ColStyle
        Dim os As Object
        '###########################
        '帳號欄
        cs = New UGrid.ColStyle
        cs.ColName = GetFieldValue("USERNAME")
        cs.ColIndex = 0
        cs.FormatString = "<a href=""User_edit.aspx?user={0}"">{0}</a>"
        ' Fills {0} with the value of the column whose alias is the localized USERNAME label,
        ' which is the alias CreateSQL gives to column 0.
        cs.FormatFieldsIndex = GetFieldValue("USERNAME")
        DataGrid1.AddColStyle(cs)

        '設定表格列 動作欄位
        os = New UGrid.ColStyle

        os.ColName = GetFieldValue("ACTION")
        os.ColIndex = 11
        os.FormatString = "<a href=""user_admin.aspx?user={0}"" target='user_admin'>" & GetFieldValue("ADMIN") & "</a>&nbsp;" & _
            "<a href=""#"" onclick=""return delUser('{0}');"">" & GetFieldValue("DELETE") & "</a>"
        os.FormatFieldsIndex = GetFieldValue("USERNAME")
        DataGrid1.AddColStyle(os)

        '##################################
        DataGrid1.PageSize = 25

        DataGrid1.Visible = True
        DataGrid1.SQLStr = SQL
        ' On the first load the grid is only given the SQL here; an explicit bind happens only on
        ' postbacks such as a search.
        If IsPostBack Then DataGrid1.BindData()
        pnlFind.Visible = False
        Button2.Visible = True

    End Sub
    ''' <summary>
    ''' Shows the search form in place of the grid, and BindSQL switches the two back after the next
    ''' search.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        pnlFind.Visible = True
        DataGrid1.Visible = False
        Button2.Visible = False
    End Sub
    ''' <summary>
    ''' Rel 0 to 5 index the operator array, so Rel=1 with Key "5" gives &gt;'5'. Rel 6, 7 and 8
    ''' give prefix, contains and suffix LIKE patterns, so Rel=7 with "a b" gives like '%a[ ]b%'.
    ''' </summary>
    Private Function RelValue(ByVal Rel As Integer, ByVal Key As String) As String
        Dim a() As String = Split("=|>|<|>=|<=|<>", "|")
        If Rel > 5 Then Key = SQLKey(Key)
        If Rel <= 5 Then
            RelValue = a(Rel) & "'" & Replace(Key, "'", "''") & "'"
        ElseIf Rel = 7 Then
            RelValue = "like '%" & Key & "%'"
        ElseIf Rel = 6 Then
            RelValue = "like '" & Key & "%'"
        ElseIf Rel = 8 Then
            RelValue = "like '%" & Key & "'"
        End If
    End Function
    ''' <summary>
    ''' Doubles quotes and brackets % and spaces, so they match literally inside a LIKE pattern.
    ''' </summary>
    Private Function SQLKey(ByVal s As String) As String
        s = s.Replace("'", "''")
        s = s.Replace("%", "[%]")
        s = s.Replace(" ", "[ ]")
        SQLKey = s

    End Function
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim SqlWhere As String = ""
        Dim SqlOrder As String = ""
        Dim Value As String

        Dim i As Integer

        For i = 0 To UBound(FIELDS) Step 2
            ' The operator select is named R_x but read as r_x; request collection lookups are not
            ' case-sensitive, so both names refer to the same field.
            Value = Request("v_" & FIELDS(i + 1))
            If (Value Is Nothing) = False And Value <> "" Then
                ' Example: v_dept="IT" with r_dept=7 appends [dept] like '%IT%', joined to earlier
                ' conditions with " and ".
                SqlWhere &= IIf(SqlWhere <> "", " and ", "") & "[" & FIELDS(i + 1) & "] " & RelValue(Request("r_" & FIELDS(i + 1)), Value)
            End If
            ' Every sort item value comes from FIELDS, so one pair matches, and the order clause
            ' is built from that column alone.
            If cboOrder.SelectedItem.Value = FIELDS(i + 1) Then
                SqlOrder = "[" & FIELDS(i + 1) & "]" & IIf(chkDesc.Checked, " desc", "")
            End If
        Next
        BindSQL(CreateSQL(SqlWhere, SqlOrder))
    End Sub
End Class
