' Runs a SQL query, shows its rows in a paged DataGrid, and drives first/previous/next/last and
' go-to-page navigation with a page summary label. The host sets SQLStr, extra columns, per-column
' format styles, hidden fields and merge options before Load on the first request, or before
' calling BindData on a postback. DataGridDataBind then writes that setup into ViewState. On a
' later postback it reads the setup back, so the navigation handlers only change the page index
' and rebind. Each bind reruns the whole query, builds the columns from the result, binds, then
' applies cell merging and the navigation state.
Option Explicit On 

Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Configuration

Public Class UGrid
    Inherits System.Web.UI.UserControl

    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSQL As Label
    Protected WithEvents LBtnFirst As LinkButton
    Protected WithEvents LBtnPrev As LinkButton
    Protected WithEvents LBtnNext As LinkButton
    Protected WithEvents LBtnLast As LinkButton
    ''' <summary>
    ''' Holds a 1-based page number typed by the user and read by btnGO_Click.
    ''' </summary>
    Protected WithEvents txtGo As TextBox
    Protected WithEvents btnGO As Button
    ''' <summary>
    ''' Triggers the export in Button1_Click.
    ''' </summary>
    Protected WithEvents Button1 As Button
    ''' <summary>
    ''' Filled by SetPageText with the localized page summary.
    ''' </summary>
    Protected WithEvents lblPageInfo As Label

    ''' <summary>
    ''' True only while BindData runs; it makes DataGridDataBind save the current setup to ViewState
    ''' even on a postback.
    ''' </summary>
    Private blnRun As Boolean
    ''' <summary>
    ''' Zero until a bind has run in the current request, because only DataGridDataBind sets it.
    ''' </summary>
    Private iRecordCount As Integer

    Private mSQL As String
    Private mPageIndex As Integer
    ''' <summary>
    ''' A VB Collection, so its items are read with indexes starting at 1, unlike the zero-based
    ''' lists below.
    ''' </summary>
    Private _Cols As New Collection
    Private _ColStyles As New ArrayList
    ''' <summary>
    ''' Result column names that get no bound column. ArrayList.IndexOf compares the names
    ''' case-sensitively against the query's column names.
    ''' </summary>
    Private _HiddenFields As New ArrayList

    Protected WithEvents ltrNav As Literal

    ''' <summary>
    ''' Describes how ItemDataBound rewrites one grid cell. ColIndex is the cell position in the
    ''' grid's column order. FormatString is a composite format. FormatFieldsIndex is a
    ''' comma-separated list of result column names whose values fill {0}, {1} and so on. ColName is
    ''' only saved and restored.
    ''' </summary>
    Public Structure ColStyle
        Dim ColIndex As Integer
        Dim ColName As String
        Dim FormatString As String
        Dim FormatFieldsIndex As String
    End Structure


    Private _MergeCell As Boolean
    Private _MergeCells As New ArrayList

    Public Property MergeCell() As Boolean
        Get
            Return _MergeCell
        End Get
        Set(ByVal Value As Boolean)
            _MergeCell = Value
        End Set
    End Property

    Protected _No_Page As Boolean = False
    Public Property NO_Page() As Boolean
        Get
            Return _No_Page
        End Get
        Set(ByVal Value As Boolean)
            _No_Page = Value
        End Set
    End Property

    ''' <summary>
    ''' Any assignment lists the column index once, whatever value is assigned; duplicates are
    ''' ignored. MergeCellSub merges the listed columns when MergeCell is true.
    ''' </summary>
    Default Public Property MergeCells(ByVal Index As Integer) As Boolean
        Get
            MergeCells = IIf((_MergeCells.IndexOf(Index) <> -1), False, True)

        End Get
        Set(ByVal Value As Boolean)
            If _MergeCells.IndexOf(Index) = -1 Then
                _MergeCells.Add(Index)
            End If
        End Set
    End Property

    Public Sub AddColStyle(ByVal Value As ColStyle)
        _ColStyles.Add(Value)
    End Sub


    Public Property Grid() As DataGrid
        Get
            Return DataGrid1
        End Get
        Set(ByVal Value As DataGrid)

        End Set
    End Property

    Public Property SQLStr() As String
        Get
            Return mSQL
        End Get
        Set(ByVal Value As String)
            mSQL = Value
        End Set
    End Property

    Public Property PageSize() As Integer
        Get
            Return DataGrid1.PageSize
        End Get
        Set(ByVal Value As Integer)
            DataGrid1.PageSize = Value
        End Set
    End Property

    Public ReadOnly Property PageCount() As Integer
        Get
            Return DataGrid1.PageCount
        End Get
    End Property

    Public ReadOnly Property RecordCount() As Integer
        Get
            Return iRecordCount
        End Get
    End Property

    ''' <summary>
    ''' Writes go straight to the grid without a range check. DataGridDataBind clamps the index on
    ''' the next bind.
    ''' </summary>
    Public Property PageIndex() As Integer
        Get
            Return DataGrid1.CurrentPageIndex
        End Get
        Set(ByVal Value As Integer)
            DataGrid1.CurrentPageIndex = Value
        End Set
    End Property

    Public Sub AddCol(ByVal Col As DataGridColumn)
        _Cols.Add(Col)
    End Sub

    Public Sub AddHiddenField(ByVal FieldName As String)
        _HiddenFields.Add(FieldName)
    End Sub

    ''' <summary>
    ''' Takes one of two branches. The save branch runs on the first request or inside BindData. The
    ''' restore branch runs on other postbacks. Neither a value changed through the properties on a
    ''' plain postback nor the fresh lists reach the query unless BindData is called.
    ''' </summary>
    Private Sub DataGridDataBind()
        Dim ds As DataSet = New DataSet
        Dim oConnection As SqlConnection
        Dim oDataAdapter As SqlDataAdapter
        Dim ColsCount As Integer

        Dim PageCount As Integer
        Dim i As Integer

        ' On the first request, or when blnRun is set, the current properties are the source of
        ' truth and are written into ViewState.
        If Not IsPostBack Or blnRun Then
            Me.ViewState.Add("sql", mSQL)
            Me.ViewState.Add("hiddenfields", _HiddenFields)

            Me.ViewState.Add("cols_count", _Cols.Count)
            ' Saved under 1-based keys cols_1 to cols_N to match the Collection; the style keys
            ' below start at 0.
            For i = 1 To _Cols.Count
                Me.ViewState.Add("cols_" & i, _Cols.Item(i))
            Next

            Me.ViewState.Add("colstyle_cnt", _ColStyles.Count)
            Dim ColStyle As ColStyle
            For i = 0 To _ColStyles.Count - 1
                ColStyle = _ColStyles(i)
                Me.ViewState.Add("colstyle_" & i & "_colindex", ColStyle.ColIndex)
                Me.ViewState.Add("colstyle_" & i & "_colname", ColStyle.ColName)
                Me.ViewState.Add("colstyle_" & i & "_FormatFieldsIndex", ColStyle.FormatFieldsIndex)
                Me.ViewState.Add("colstyle_" & i & "_FormatString", ColStyle.FormatString)
            Next


            Me.ViewState.Add("mergecells", _MergeCells)
            Me.ViewState.Add("mergecell", _MergeCell)
            Me.ViewState.Add("no_page", _No_Page)

        Else
            ' On other postbacks the fields start empty, so every setting is rebuilt from the keys
            ' written by the branch above.
            mSQL = ViewState("sql")
            _HiddenFields = DirectCast(ViewState("hiddenfields"), ArrayList)

            ColsCount = ViewState("cols_count")
            For i = 1 To ColsCount
                _Cols.Add(DirectCast(Me.ViewState("cols_" & i), DataGridColumn))
            Next

            ColsCount = ViewState("colstyle_cnt")
            Dim ColStyle As ColStyle
            For i = 0 To ColsCount - 1
                ColStyle = New ColStyle
                ColStyle.ColName = ViewState("colstyle_" & i & "_colname")
                ColStyle.ColIndex = ViewState("colstyle_" & i & "_colindex")
                ColStyle.FormatString = ViewState("colstyle_" & i & "_FormatString")
                ColStyle.FormatFieldsIndex = ViewState("colstyle_" & i & "_FormatFieldsIndex")
                _ColStyles.Add(ColStyle)
            Next


            _MergeCells = DirectCast(ViewState("mergecells"), ArrayList)
            MergeCell = ViewState("mergecell")

            _No_Page = ViewState("no_page")
        End If

        oConnection = New SqlConnection(ConfigurationSettings.AppSettings("connString"))
        oDataAdapter = New SqlDataAdapter(mSQL, oConnection)
        ' Fill opens and closes the connection itself, and the result table is read as Tables(0).
        oDataAdapter.Fill(ds)

        Dim ColCollection As DataColumnCollection = ds.Tables(0).Columns

        ' Every result column not named in the hidden fields becomes a bound column, in query
        ' order. The AddCol columns come after them, so ColStyle.ColIndex and merge indices count
        ' these columns first. Columns left by an earlier bind in the same request are dropped.
        DataGrid1.Columns.Clear()
        For i = 0 To ColCollection.Count - 1
            If _HiddenFields.IndexOf(ColCollection(i).ColumnName) = -1 Then
                Dim Col As BoundColumn = New BoundColumn
                Col.DataField = ColCollection(i).ColumnName
                Col.HeaderText = ColCollection(i).Caption
                DataGrid1.Columns.Add(Col)
            End If
        Next

        ' Columns added with AddCol go after the bound columns, so with three visible query
        ' columns the first AddCol column sits at index 3.
        ColCollection = Nothing

        If _Cols.Count > 0 Then
            For i = 1 To _Cols.Count
                DataGrid1.Columns.Add(DirectCast(_Cols.Item(i), DataGridColumn))
            Next
        End If

        iRecordCount = ds.Tables(0).Rows.Count
        ' For example, 23 rows with PageSize 10 gives 2.3, rounded up to 3 pages. With no rows the
        ' count is 0.
        PageCount = Math.Ceiling(iRecordCount / PageSize)

        DataGrid1.VirtualItemCount = ds.Tables(0).Rows.Count

        With DataGrid1
            ' A negative index becomes 0. An index past the end becomes the last page; for
            ' example, index 5 with 3 pages becomes 2. With zero pages an index of 0 or more is
            ' left alone.
            If .CurrentPageIndex < 0 Then
                .CurrentPageIndex = 0
            ElseIf .CurrentPageIndex > PageCount - 1 And PageCount >= 1 Then
                .CurrentPageIndex = PageCount - 1
            End If
        End With

        DataGrid1.DataSource = ds.Tables(0).DefaultView
        ' ItemDataBound runs during this call, so the formatted cell text already exists when
        ' MergeCellSub compares cells.
        DataGrid1.DataBind()

        If _MergeCell Then
            ' Merging runs after binding because it works on the rendered items of the current
            ' page only.
            MergeCellSub(DataGrid1)
        End If

        If Not _No_Page Then
            Call SetPageText()
            Call SetNavState()
        End If

        ds.Clear()
        ds.Dispose()
        ds = Nothing

        oDataAdapter.Dispose()
        oDataAdapter = Nothing

        oConnection.Close()
        oConnection.Dispose()
        oConnection = Nothing
    End Sub

    ''' <summary>
    ''' For each listed column, equal text in consecutive rows is joined into one cell. The first
    ''' cell of a run keeps its text and gains one RowSpan per following equal row, and the
    ''' following cells are hidden. For example, the texts A, A, B give row 0 RowSpan 2, row 1
    ''' hidden, and row 2 RowSpan 1.
    ''' </summary>
    Private Sub MergeCellSub(ByVal dgr As DataGrid)
        Dim iRow As Integer
        Dim iCol As Integer
        Dim iMaxIndex As Integer
        Dim Index As Integer
        Dim szText As String

        For Index = 0 To _MergeCells.Count - 1
            iCol = _MergeCells(Index)
            If dgr.Items.Count > 0 Then
                szText = dgr.Items(0).Cells(iCol).Text
                dgr.Items(0).Cells(iCol).RowSpan = 1
                iMaxIndex = 0

                For iRow = 1 To dgr.Items.Count - 1
                    If dgr.Items(iRow).Cells(iCol).Text = szText Then
                        dgr.Items(iRow).Cells(iCol).Visible = False
                        dgr.Items(iMaxIndex).Cells(iCol).RowSpan += 1
                    Else
                        szText = dgr.Items(iRow).Cells(iCol).Text
                        iMaxIndex = iRow
                        dgr.Items(iRow).Cells(iCol).RowSpan = 1
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the summary from the grid's paging values. With PageSize 10, page index 2 and 23
    ''' records, the range is 21 to 30, capped to 23. The format arguments are, in order: record
    ''' count, page size, page count, first and last record, and the 1-based page number.
    ''' </summary>
    Private Sub SetPageText()
        Dim StartRecord As Long
        Dim EndRecrod As Long

        StartRecord = Me.PageSize * PageIndex + 1
        EndRecrod = Me.PageSize * (PageIndex + 1)

        If EndRecrod > Me.RecordCount Then
            EndRecrod = Me.RecordCount
        End If

        lblPageInfo.Text = String.Format(LangStr.GetFieldValue("PAGE_STRING"), Me.RecordCount, Me.PageSize, Me.PageCount, StartRecord, EndRecrod, Me.PageIndex + 1)
    End Sub

    ''' <summary>
    ''' With one page or none, all four links are disabled. On the first page only next and last are
    ''' enabled, on the last page only first and previous, and on a middle page all four.
    ''' </summary>
    Private Sub SetNavState()
        If Me.PageCount <= 1 Then
            LBtnFirst.Enabled = False
            LBtnPrev.Enabled = False
            LBtnNext.Enabled = False
            LBtnLast.Enabled = False
        Else
            If Me.PageIndex = 0 Then
                LBtnFirst.Enabled = False
                LBtnPrev.Enabled = False
                LBtnNext.Enabled = True
                LBtnLast.Enabled = True
            ElseIf Me.PageIndex = Me.PageCount - 1 Then
                LBtnFirst.Enabled = True
                LBtnPrev.Enabled = True
                LBtnNext.Enabled = False
                LBtnLast.Enabled = False
            Else
                LBtnFirst.Enabled = True
                LBtnPrev.Enabled = True
                LBtnNext.Enabled = True
                LBtnLast.Enabled = True
            End If
        End If
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' Turns on the message authentication check for the page's view state. The SQL and column
        ' setup restored by DataGridDataBind come from there.
        Me.Page.EnableViewStateMac = True
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Binds here only on the first request with SQL set. On postbacks the link texts are kept
        ' by the links' own view state, and binding comes from a navigation handler or BindData.
        If Not IsPostBack And mSQL <> "" Then
            LBtnFirst.Text = LangStr.GetFieldValue("MOVE_FIRST")
            LBtnNext.Text = LangStr.GetFieldValue("MOVE_NEXT")
            LBtnPrev.Text = LangStr.GetFieldValue("MOVE_PREV")
            LBtnLast.Text = LangStr.GetFieldValue("MOVE_LAST")

            Call DataGridDataBind()
        End If
    End Sub

    ''' <summary>
    ''' The host calls this on a postback after changing SQLStr or the column setup, so the new
    ''' settings are bound and saved to ViewState. The flag is reset afterward so later binds in the
    ''' request restore from ViewState.
    ''' </summary>
    Public Sub BindData()
        blnRun = True
        Call DataGridDataBind()
        blnRun = False
    End Sub

    Private Sub LBtnFirst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBtnFirst.Click
        PageIndex = 0
        DataGridDataBind()
    End Sub

    Private Sub LBtnPrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBtnPrev.Click
        ' Going below 0 is corrected to 0 by the clamp in DataGridDataBind.
        PageIndex -= 1
        DataGridDataBind()
    End Sub

    Private Sub LBtnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBtnNext.Click
        PageIndex += 1
        DataGridDataBind()
    End Sub

    Private Sub LBtnLast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBtnLast.Click
        PageIndex = PageCount - 1
        DataGridDataBind()
    End Sub

    Private Sub go_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub btnGO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGO.Click
        Try
            ' Typing 3 gives index 2. Text that does not parse leaves the index unchanged.
            ' Out-of-range numbers such as 0 or 99 are clamped by DataGridDataBind to the first or
            ' last page.
            PageIndex = Integer.Parse(txtGo.Text) - 1
        Catch ex As Exception
        End Try
        DataGridDataBind()
    End Sub

    Private Sub DataGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.SelectedIndexChanged

    End Sub

    Private Sub DataGrid1_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemCreated

    End Sub

    ''' <summary>
    ''' Rewrites styled cells on data rows only; header, footer and pager rows keep their text.
    ''' </summary>
    Private Sub DataGrid1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemDataBound
        If _ColStyles.Count > 0 And (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim DataRecord As DataRowView = DirectCast(e.Item.DataItem, DataRowView)
            Dim ColStyle As ColStyle
            Dim i As Integer
            Dim j As Integer
            Dim Cell As TableCell
            Dim Values() As String

            For i = 0 To _ColStyles.Count - 1
                ColStyle = _ColStyles(i)
                ' Each name is looked up in the row view, which holds every query column, so
                ' hidden fields can still feed a format.
                Values = Split(ColStyle.FormatFieldsIndex, ",")
                For j = 0 To Values.GetUpperBound(0)
                    ' A database null becomes an empty string before formatting.
                    Values(j) = IIf(IsDBNull(DataRecord(Values(j))), "", DataRecord(Values(j)))
                Next

                Cell = e.Item.Cells(ColStyle.ColIndex)
                ' For example, FormatFieldsIndex "Name,Id" and FormatString "{0} ({1})" on a row
                ' with Name Bolt and Id 7 give "Bolt (7)".
                Cell.Text = String.Format(ColStyle.FormatString, Values)
            Next
        End If
    End Sub

    Private Sub DataGrid1_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.DataBinding

    End Sub

    Private Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub

    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim OutputObj As New toExcel.DataGridToCSV()
        ' The columns are added in code, so they are bound again here, every row on one page.
        DataGrid1.AllowPaging = False
        DataGridDataBind()
        ' The file name is the grid's ID with .xls appended, for example DataGrid1.xls.
        OutputObj.GenerateFile(Me.Page, Me.DataGrid1, DataGrid1.ID & ".xls")
    End Sub

    Private Sub DataGrid1_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DataGrid1.SortCommand

    End Sub

    Private Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged

    End Sub
End Class
