''' <summary>
''' Builds, on each page load, an HTML table of the current user's mail folders, showing for each
''' folder its new-mail count, message count, used size and share of the mailbox quota. Page_Load
''' reads the quota and inbox figures directly, then calls GetFolderInfo for four built-in folders
''' and for each user folder row, appending one nine-cell row per folder to _Folders. Each folder's
''' counts and size are also added to running totals held in page fields. The quota and the total
''' used size are finally formatted into text fields. Every query is limited to UserID from the base
''' page.
''' </summary>
Public Class Migrated_Folder
    Inherits PageBaseMailbox
    ''' <summary>
    ''' Table rows for the page; the first assignment in Page_Load replaces any earlier value, and
    ''' each later folder is appended to it.
    ''' </summary>
    Protected _Folders As String
    ''' <summary>
    ''' Display text for the quota and for the total used size, set at the end of Page_Load.
    ''' </summary>
    Protected _SizeText, _TotalUsedText As String

    ''' <summary>
    ''' Quota read from tblUser.[size]; it is the divisor for every percentage cell.
    ''' </summary>
    Protected _BoxSize As Long
    ''' <summary>
    ''' Running sums over the inbox, the four built-in folders and every user folder; nTotalUsed
    ''' feeds _TotalUsedText.
    ''' </summary>
    Protected nTotalMailCnt, nTotalNewMail, nTotalUsed As Long

    Protected WithEvents lblSize As Global.System.Web.UI.WebControls.Label

    <DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Figures for one folder as returned by GetFolderInfo; Name is left unset there and filled in
    ''' by the caller.
    ''' </summary>
    Private Structure Folder
        Public ID As Long
        Public Name As String
        Public Size As Long
        Public NewMail As Long
        Public MailCount As Long
    End Structure

    ''' <summary>
    ''' Runs three tblMail3 queries for one folder of the current user. sum() yields a single DBNull
    ''' row when the folder holds no mail, so Size keeps the structure's default of 0, while both
    ''' count queries return 0. ID simply echoes the argument.
    ''' </summary>
    Private Function GetFolderInfo(ByVal FolderId As Long) As Folder
        Dim dt As DataTable
        Dim t As New LocalDataInterface
        Dim f As Folder
        f.ID = FolderId
        dt = t.GetTable("select sum([size]) from tblMail3 where folder_id=" & FolderId & _
            " and u_id=" & UserID)
        If Not IsDBNull(dt.Rows(0)(0)) Then
            f.Size = CLng(dt.Rows(0)(0))
        End If
        f.NewMail = CLng(t.GetValue("select count(*) from tblMail3 where folder_id=" & FolderId _
            & " and isread=0 and  u_id=" & UserID))
        f.MailCount = CLng(t.GetValue("select count(*) from tblMail3 where folder_id=" & FolderId _
            & " and u_id=" & UserID))
        t = Nothing
        Return f
    End Function

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As DataTable
        Dim t As New LocalDataInterface
        ' Rows(0) assumes a tblUser row exists for UserID; column 0 is the quota used by all
        ' percentages.
        dt = CType(t.DalCommands.ExecuteQuery(ReturnType.DataSet, "select [size],[used] from tblUser where id=" & UserID), DataSet).Tables(0)
        _BoxSize = CLng(dt.Rows(0)(0))
        Dim nTotalSize As Long = CLng(dt.Rows(0)(1))
        Dim nInboxUsed As Long
        ' Inbox figures come from tblMail, unlike the tblMail3 queries in GetFolderInfo; a DBNull
        ' sum for an empty inbox leaves nInboxUsed at 0.
        dt = CType(t.DalCommands.ExecuteQuery(ReturnType.DataSet, "select sum([size]) from tblMail where u_id=" & UserID), DataSet).Tables(0)
        If Not IsDBNull(dt.Rows(0)(0)) Then
            nInboxUsed = CLng(dt.Rows(0)(0))
        End If
        Dim nNewMailCnt As Long = CLng(t.GetValue("select count(*) from tblMail where isread=0 and  u_id=" & UserID))
        Dim nMailCnt As Long = CLng(t.GetValue("select count(*) from tblMail where u_id=" & UserID))
        ' Each row has nine cells. The three action cells are filled with &nbsp; for built-in
        ' folders so the columns stay aligned with user folder rows.
        _Folders = String.Format("<tr align=center class=bgcolor1>" & vbCrLf & _
            "<td><a href=inbox.aspx?folder={0}>{1}</a></td>" & vbCrLf & _
            "<td>{2}</td><td>{3}</td><td>{4}</td><td>{5}%</td>" & vbCrLf & _
            "<td width=10%>{6}</td><td width=10%>{7}</td><td width=10%>{8}</td></tr>", _
            0, GetFieldValue("INBOX"), nNewMailCnt, nMailCnt, FormatSize(nInboxUsed), _
            FormatNumber(nInboxUsed / _BoxSize * 100, -1), "&nbsp;", "&nbsp;", "&nbsp;")
        ' The inbox row above formats its percentage with -1 digits, which selects the regional
        ' default, while later rows fix 2 decimals; for example, 250 used of a 1000 quota gives
        ' 25. Its figures seed the running totals.
        nTotalMailCnt = nMailCnt
        nTotalNewMail = nNewMailCnt
        nTotalUsed = nInboxUsed


        Dim f As Folder
        ' Each built-in folder follows the same steps: fetch its figures, set its localized name,
        ' append a row with blank action cells, then add to the totals.
        f = GetFolderInfo(BrisaTo.SysFolders.Draft)
        f.Name = GetFieldValue("DRAFT")
        ' Division is floating point before formatting; for example, Size 512 with _BoxSize 2048
        ' gives 512 / 2048 * 100 = 25, shown as 25.00.
        _Folders = _Folders & String.Format("<tr align=center class=bgcolor1>" & vbCrLf & _
            "<td><a href=inbox.aspx?folder={0}>{1}</a></td>" & vbCrLf & _
            "<td>{2}</td><td>{3}</td><td>{4}</td><td>{5}%</td>" & vbCrLf & _
            "<td width=10%>{6}</td><td width=10%>{7}</td><td width=10%>{8}</td></tr>", _
            f.ID, f.Name, f.NewMail, f.MailCount, FormatSize(f.Size), _
            FormatNumber(f.Size / _BoxSize * 100, 2), "&nbsp;", "&nbsp;", "&nbsp;")
        nTotalMailCnt = nTotalMailCnt + f.MailCount
        nTotalNewMail = nTotalNewMail + f.NewMail
        nTotalUsed = nTotalUsed + f.Size

        f = GetFolderInfo(BrisaTo.SysFolders.Outbox)
        f.Name = GetFieldValue("OUTBOX")
        _Folders = _Folders & String.Format("<tr align=center class=bgcolor1>" & vbCrLf & _
            "<td><a href=inbox.aspx?folder={0}>{1}</a></td>" & vbCrLf & _
            "<td>{2}</td><td>{3}</td><td>{4}</td><td>{5}%</td>" & vbCrLf & _
            "<td width=10%>{6}</td><td width=10%>{7}</td><td width=10%>{8}</td></tr>", _
            f.ID, f.Name, f.NewMail, f.MailCount, FormatSize(f.Size), _
            FormatNumber(f.Size / _BoxSize * 100, 2), "&nbsp;", "&nbsp;", "&nbsp;")
        nTotalMailCnt = nTotalMailCnt + f.MailCount
        nTotalNewMail = nTotalNewMail + f.NewMail
        nTotalUsed = nTotalUsed + f.Size

        f = GetFolderInfo(BrisaTo.SysFolders.Deleted)
        f.Name = GetFieldValue("DELETED")
        _Folders = _Folders & String.Format("<tr align=center class=bgcolor1>" & vbCrLf & _
            "<td><a href=inbox.aspx?folder={0}>{1}</a></td>" & vbCrLf & _
            "<td>{2}</td><td>{3}</td><td>{4}</td><td>{5}%</td>" & vbCrLf & _
            "<td width=10%>{6}</td><td width=10%>{7}</td><td width=10%>{8}</td></tr>", _
            f.ID, f.Name, f.NewMail, f.MailCount, FormatSize(f.Size), _
            FormatNumber(f.Size / _BoxSize * 100, 2), "&nbsp;", "&nbsp;", "&nbsp;")
        nTotalMailCnt = nTotalMailCnt + f.MailCount
        nTotalNewMail = nTotalNewMail + f.NewMail
        nTotalUsed = nTotalUsed + f.Size

        f = GetFolderInfo(BrisaTo.SysFolders.Trash)
        f.Name = GetFieldValue("TRASH")
        _Folders = _Folders & String.Format("<tr align=center class=bgcolor1>" & vbCrLf & _
            "<td><a href=inbox.aspx?folder={0}>{1}</a></td>" & vbCrLf & _
            "<td>{2}</td><td>{3}</td><td>{4}</td><td>{5}%</td>" & vbCrLf & _
            "<td width=10%>{6}</td><td width=10%>{7}</td><td width=10%>{8}</td></tr>", _
            f.ID, f.Name, f.NewMail, f.MailCount, FormatSize(f.Size), _
            FormatNumber(f.Size / _BoxSize * 100, 2), "&nbsp;", "&nbsp;", "&nbsp;")
        nTotalMailCnt = nTotalMailCnt + f.MailCount
        nTotalNewMail = nTotalNewMail + f.NewMail
        nTotalUsed = nTotalUsed + f.Size

        ' User folders are listed by id and folder_name; each one gets the same figures as the
        ' built-in folders, plus three action links.
        dt = t.GetTable("select id,folder_name from tblUserFolder where u_id=" & UserID)
        For i As Integer = 0 To dt.Rows.Count - 1
            f = GetFolderInfo(CLng(dt.Rows(i)("id")))
            ' Folder names are user-entered text placed into markup, so they are HTML-encoded;
            ' built-in names come from GetFieldValue unencoded.
            f.Name = Server.HtmlEncode(CStr(dt.Rows(i)("folder_name")))
            ' The last three cells call client-side postClear, renameFdr and postDel with the
            ' folder id, so those script functions must exist on the page.
            _Folders = _Folders & String.Format("<tr align=center class=bgcolor1>" & vbCrLf & _
                "<td><a href=inbox.aspx?folder={0}>{1}</a></td>" & vbCrLf & _
                "<td>{2}</td><td>{3}</td><td>{4}</td><td>{5}%</td>" & vbCrLf & _
                "<td width=10%>{6}</td><td width=10%>{7}</td><td width=10%>{8}</td></tr>", _
                f.ID, f.Name, f.NewMail, f.MailCount, FormatSize(f.Size), _
                FormatNumber(f.Size / _BoxSize * 100, 2), _
                "[<a href=""javascript:postClear('" & f.ID & "');"">" & GetFieldValue("EMPTY") _
                & "</a>]", _
                "[<a href=""javascript:renameFdr('" & f.ID & "');"">" & GetFieldValue("RENAME") _
                & "</a>]", _
                "[<a href=""javascript:postDel('" & f.ID & "');"">" & GetFieldValue("DELETE") _
                & "</a>]")
            ' User folder figures join the same totals as the inbox and built-in folders.
            nTotalMailCnt = nTotalMailCnt + f.MailCount
            nTotalNewMail = nTotalNewMail + f.NewMail
            nTotalUsed = nTotalUsed + f.Size
        Next

        ' Both sizes use FormatSize, the same formatting as the per-folder size cells.
        _SizeText = FormatSize(_BoxSize)
        _TotalUsedText = FormatSize(nTotalUsed)
        dt = Nothing
        t = Nothing
    End Sub


End Class
