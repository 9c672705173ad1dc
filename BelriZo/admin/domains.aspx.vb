Imports System.Data
Imports System.Web.UI.WebControls
Imports BelriZo.UGrid

''' <summary>
''' Lists the rows of tblDomain in a paged grid and offers a search form whose per-field filters and
''' chosen sort order are turned into the grid's SQL.
''' </summary>
Public Class Domains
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

    ''' <summary>
    ''' Only the first request fills the captions from GetFieldValue, builds the search rows and
    ''' binds the initial query, which has no filter and is ordered by creation date.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            Button1.Text = Me.GetFieldValue("QUERY")
            btnFind.Text = Me.GetFieldValue("QUERY")
            lblOrderBy.Text = Me.GetFieldValue("ORDER_BY")
            lblTitle.Text = Me.GetFieldValue("DOMAIN_QUERY")
            chkDesc.Text = Me.GetFieldValue("DESC")
            Page.ClientScript.RegisterHiddenField("_DEL_CONFIRM", Me.GetFieldValue("DEL_CONFIRM"))
            Dim i As Integer
            ' FIELDS holds pairs of a caption key and a column name, so stepping by 2 visits each
            ' pair; (i \ 2) Mod 2 alternates the row class, e.g. i = 4 gives pair 2 and class
            ' TableLine1.
            For i = 0 To UBound(FIELDS) Step 2
                cboOrder.Items.Add(New ListItem(Me.GetFieldValue(FIELDS(i)), FIELDS(i + 1)))
                Literal1.Text += "          <tr class=""TableLine" & IIf((i \ 2) Mod 2 = 0, "1", "2") & """>"
                Literal1.Text += "            	<td>" & Me.GetFieldValue(FIELDS(i)) & "</td><td>"
                ' The select and the text box are named after the column (R_ and v_ prefixes), and
                ' btnFind_Click reads them back by those names.
                Literal1.Text += "            		<select name=""R_" & FIELDS(i + 1) & """ class=""SmallSelect"">"
                ' Values 0 to 5 index RelValue's operator table; 6, 7 and 8 choose the
                ' starts-with, contains and ends-with LIKE forms, with 7 preselected.
                Literal1.Text += "            			<option value=""0"">" & Me.GetFieldValue("EQUAL") & "</option>"
                Literal1.Text += "            			<option value=""1"">" & Me.GetFieldValue("MORE_THAN") & "</option>"
                Literal1.Text += "            			<option value=""2"">" & Me.GetFieldValue("LESS_THAN") & "</option>"
                Literal1.Text += "            			<option value=""3"">" & Me.GetFieldValue("NOT_LESS_THAN") & "</option>"
                Literal1.Text += "            			<option value=""4"">" & Me.GetFieldValue("NOT_MORE_THAN") & "</option>"
                Literal1.Text += "            			<option value=""5"">" & Me.GetFieldValue("NOT_EQUAL") & "</option>"
                Literal1.Text += "            			<option value=""6"">" & Me.GetFieldValue("BEGIN_AS") & "</option>"
                Literal1.Text += "            			<option value=""7"" selected>" & Me.GetFieldValue("INCLUDE") & "</option>"
                Literal1.Text += "            			<option value=""8"">" & Me.GetFieldValue("END_AS") & "</option>"
                Literal1.Text += "            		</select>"
                Literal1.Text += "<INPUT name='v_" & FIELDS(i + 1) & "' type=""text"" size=""30"" class=""SmallInput"">"
                Literal1.Text += "</td></tr>"
            Next
            BindSQL(CreateSQL("", "[create_date]"))
        End If
    End Sub

    ''' <summary>
    ''' Adds the two column styles on each call: column 0 shows the domain name as a link to
    ''' domain_edit.aspx, and column 10, the empty ACTION column of CreateSQL, shows admin, CNAME
    ''' and delete links for the same domain.
    ''' </summary>
    Private Sub BindSQL(ByVal sql As String)
        Dim cs As ColStyle
        cs = New UGrid.ColStyle
        cs.ColName = Me.GetFieldValue("DOMAIN_NAME")
        cs.ColIndex = 0
        cs.FormatString = "<a href=""domain_edit.aspx?domain={0}"">{0}</a>"
        cs.FormatFieldsIndex = Me.GetFieldValue("DOMAIN_NAME")
        DataGrid1.AddColStyle(cs)

        Dim csAction As Object = New UGrid.ColStyle
        With csAction
            .ColName = Me.GetFieldValue("ACTION")
            .ColIndex = 10
            .FormatString = "<a href=""domain_admin.aspx?domain={0}"" target='domain'>" & Me.GetFieldValue("ADMIN") & "</a>&nbsp;" & _
                    "<a href=""domain_Share.aspx?domain={0}"">" & Me.GetFieldValue("DOMAIN_CNAME") & "</a>&nbsp;" & _
                    "<a href=""domain_del.aspx?domain={0}"" onclick=""return delDomain();"">" & Me.GetFieldValue("DELETE") & "</a>"
            .FormatFieldsIndex = Me.GetFieldValue("DOMAIN_NAME")
            DataGrid1.AddColStyle(CType(csAction, UGrid.ColStyle))
        End With

        DataGrid1.PageSize = 25
        DataGrid1.Visible = True
        DataGrid1.SQLStr = sql
        ' Binding happens here only on postback, that is after a search, and the search panel is
        ' hidden again.
        If Page.IsPostBack Then DataGrid1.BindData()
        pnlFind.Visible = False
        Button1.Visible = True
    End Sub
    ''' <summary>
    ''' The second entry of each pair is used as the sort list value, as the control name suffix and
    ''' as a bracketed column name in WHERE and ORDER BY.
    ''' </summary>
    Private FIELDS() As String = "DOMAIN_NAME,domain,NAME,com_name,SIZE,size,MAX_USERS,max_user,CREATE_DATE,create_date,EXPIRE_DATE,out_date,ENABLED,enabled,SEND_LIMIT,sendLimit,RECEIVE_LIMIT,receiveLimit,REG_ENABLED,REG_ENABLE".Split(","c)
    ''' <summary>
    ''' Column aliases are captions passed through Globals.SQLFieldName; size is divided by 1024
    ''' twice, so 5242880 shows as 5; the empty string column is position 10; Where and Order are
    ''' appended only when not empty.
    ''' </summary>
    Private Function CreateSQL(ByVal Where As String, ByVal Order As String)
        Dim sql As String = "select [domain] as [" & Globals.SQLFieldName(Me.GetFieldValue("DOMAIN_NAME")) & "],com_name as [" & Globals.SQLFieldName(Me.GetFieldValue("NAME")) & "]" & _
            ",[size]/1024/1024 as [" & Globals.SQLFieldName(Me.GetFieldValue("SIZE")) & "(M)],[max_user] as [" & Globals.SQLFieldName(Me.GetFieldValue("MAX_USERS")) & "]" & _
            ",[create_date] as [" & Globals.SQLFieldName(Me.GetFieldValue("CREATE_DATE")) & "],[out_date] [" & Globals.SQLFieldName(Me.GetFieldValue("EXPIRE_DATE")) & "]" & _
            ",enabled as [" & Globals.SQLFieldName(Me.GetFieldValue("ENABLED")) & "],sendLimit as [" & Globals.SQLFieldName(Me.GetFieldValue("SEND_LIMIT")) & "]" & _
            ",ReceiveLimit as [" & Globals.SQLFieldName(Me.GetFieldValue("RECEIVE_LIMIT")) & "],Reg_Enable as [" & Globals.SQLFieldName(Me.GetFieldValue("REG_ENABLED")) & "]" & _
            ",'' as [" & Globals.SQLFieldName(Me.GetFieldValue("ACTION")) & "] from tblDomain" & _
            IIf(Where <> "", " where " & Where, "") & IIf(Order <> "", " order by " & Order, "")

        Return (sql)
    End Function

    ''' <summary>
    ''' Shows the search panel and hides the grid and this button; BindSQL reverses these settings.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        pnlFind.Visible = True
        DataGrid1.Visible = False
        Button1.Visible = False
    End Sub

    ''' <summary>
    ''' Rel 0 to 5 pick =, &gt;, &lt;, &gt;=, &lt;= or &lt;&gt; and quote the key with single quotes
    ''' doubled, e.g. Rel 1 and key 10 give &gt;'10'; higher values escape the key with SQLKey and
    ''' then add % wildcards.
    ''' </summary>
    Private Function RelValue(ByVal Rel As Integer, ByVal Key As String) As String
        Dim rv() As String = "=|>|<|>=|<=|<>".Split("|"c)
        If Rel > 5 Then Key = SQLKey(Key)
        If Rel <= 5 Then
            Return rv(Rel) & "'" & Key.Replace("'", "''") & "'"
        ElseIf Rel = 7 Then
            Return "like '%" & Key & "%'"
        ElseIf Rel = 6 Then
            Return "like '" & Key & "%'"
        ElseIf Rel = 8 Then
            Return "like '%" & Key & "'"
        End If
    End Function

    ''' <summary>
    ''' Doubles single quotes and wraps % and spaces in brackets so they match literally inside
    ''' LIKE, e.g. "a b%" becomes "a[ ]b[%]".
    ''' </summary>
    Private Function SQLKey(ByVal s As String) As String
        s = s.Replace("'", "''")
        s = s.Replace("%", "[%]")
        s = s.Replace(" ", "[ ]")
        Return (s)
    End Function

    ''' <summary>
    ''' Each non-empty v_ box adds "[column] operator value", joined with " and ", e.g. domain "ab"
    ''' with relation 7 gives [domain] like '%ab%'; the relation is taken from the request as a
    ''' string and converted to Integer.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim I As Integer
        Dim strW As String = ""
        Dim strO As String = ""
        For I = 0 To UBound(FIELDS) Step 2
            Dim s As String = Request("v_" & FIELDS(I + 1))
            If s <> "" Then
                strW &= IIf(strW <> "", " and ", "") & "[" & FIELDS(I + 1) & "] " & _
                    Me.RelValue(Request("r_" & FIELDS(I + 1)), s)
            End If
            ' The selected sort column becomes the ORDER BY, with desc added when chkDesc is
            ' checked.
            If cboOrder.SelectedItem.Value = FIELDS(I + 1) Then
                strO = "[" & FIELDS(I + 1) & "]" & IIf(chkDesc.Checked, " desc", "")
            End If
        Next
        Me.BindSQL(CreateSQL(strW, strO))
    End Sub

End Class
