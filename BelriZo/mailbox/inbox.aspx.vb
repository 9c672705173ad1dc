Imports System.IO

Imports BrisaTo.Mime

Partial Public Class Inbox
    Inherits PageBaseMailbox
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Folder id taken from the "folder" request value, or 0 when there is none; it picks the
    ''' table, the label, the .eml subfolder under Me.Path and the entries left out of the move
    ''' list.
    ''' </summary>
    Protected _Folder As Int64
    ''' <summary>
    ''' iBegin and iEnd are 1-based positions of the first and last mail shown on the current page.
    ''' nNewEmail counts unread mails among those shown rows only, not the whole folder.
    ''' </summary>
    Protected _Page, _PageSize, _PageCount, _RecordCount, nNewEmail, iBegin, iEnd As Int64
    Protected _FolderList As String
    ''' <summary>
    ''' Sort direction and column used in the ORDER BY; Page_Load only changes them when an
    ''' "orderby" value is posted.
    ''' </summary>
    Protected _Order As String = "Desc"
    Protected _OrderBy As String = "Create_Date"
 

#Region "Web Form Designer generated code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents lblForldName As System.Web.UI.WebControls.Label

    Protected WithEvents A1 As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents A2 As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents A3 As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents lblCnt As System.Web.UI.WebControls.Label
    Protected WithEvents lblMoveTo As System.Web.UI.WebControls.Label
    Protected WithEvents toFolder As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnMove As System.Web.UI.WebControls.Button
    Protected WithEvents ltrMail As System.Web.UI.WebControls.Literal
    Protected WithEvents frm As System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim dr As SqlClient.SqlDataReader
        Dim dt As DataTable
        Dim IsPaging As Boolean
        Dim i As Integer
        Dim n As String

        Dim db As New LocalDataInterface()

        ' Labels, button texts and the confirm/alert hidden fields are set only on the first
        ' request.
        If Not IsPostBack Then
            Me.lblMoveTo.Text = Me.GetFieldValue("MOVE_TO")
            ClientScript.RegisterHiddenField("_EMPTY_FOLDER_CONFIRM", Me.GetFieldValue("EMPTY_FOLDER_CONFIRM"))
            ClientScript.RegisterHiddenField("_KILL_MAILS_CONFIRM", Me.GetFieldValue("KILL_MAILS_CONFIRM"))
            ClientScript.RegisterHiddenField("_alert_1", Me.GetFieldValue("INBOX_ALERT_1"))
            ClientScript.RegisterHiddenField("_alert_2", Me.GetFieldValue("INBOX_ALERT_2"))

            Me.A1.InnerText = Me.GetFieldValue("DELETE")
            Me.A2.InnerText = Me.GetFieldValue("KILL")
            Me.A3.InnerText = Me.GetFieldValue("EMPTY")
            Me.btnMove.Text = Me.GetFieldValue("MOVE")
        End If

        Me.Topmargin = 5

        If Not (Me.Request("folder") Is Nothing) Then
            _Folder = CLng(Me.Request("folder"))
        Else
            _Folder = 0
        End If

        Dim sSql As String
        ' The Inbox is listed from tblMail by owner alone. Every other folder comes from tblMail3,
        ' filtered by owner and folder_id.
        If _Folder = BrisaTo.SysFolders.Inbox Then
            Me.lblForldName.Text = Me.GetFieldValue("INBOX")

            sSql = "select * from tblMail where u_id=" & UserID
        Else
            If _Folder = BrisaTo.SysFolders.Draft Then
                Me.lblForldName.Text = Me.GetFieldValue("DRAFT")
            ElseIf (_Folder = BrisaTo.SysFolders.Outbox) Then
                Me.lblForldName.Text = Me.GetFieldValue("OUTBOX")
            ElseIf (_Folder = BrisaTo.SysFolders.Deleted) Then
                Me.lblForldName.Text = Me.GetFieldValue("DELETED")
            ElseIf (_Folder = BrisaTo.SysFolders.Trash) Then
                Me.lblForldName.Text = Me.GetFieldValue("TRASH")
            Else
                ' A user folder must belong to the current user. If no row matches, the NO_FOLDER
                ' text is handed to Globals.EndOut.
                dt = db.GetTable("select folder_name from tblUserFolder where id=" & _Folder & " and u_id=" & UserID)
                If dt.Rows.Count = 0 Then
                    Globals.EndOut(Me.GetFieldValue("NO_FOLDER"))
                Else
                    Me.lblForldName.Text = dt.Rows(0)("folder_name")
                    dt.Dispose()
                End If
            End If
            sSql = "select * from tblMail3 where u_id=" & UserID & " and folder_id=" & _Folder
        End If
        ' The posted action runs before the listing query is executed, so the rows it deleted or
        ' moved are already gone from this page's output.
        If Request.Form("act") <> "" Then DoAction(Request.Form("act"))

        ' Toggle rule, for example: the current sort is size/Desc and the user clicks size, so the
        ' order becomes Asc. Clicking title instead gives title/Desc.
        If Request("orderby") <> "" Then
            ' The column links carry the order shown now (sort, order), so a second click reverses it.
            If Request("sort") <> "" Then _OrderBy = Request("sort")
            If Request("order") = "Asc" Then _Order = "Asc"
            If (Request("orderby").ToLower() = _OrderBy.ToLower()) Then
                If (_Order = "Asc") Then
                    _Order = "Desc"
                Else
                    _Order = "Asc"
                End If
            Else
                _Order = "Desc"
            End If
            _OrderBy = Request("orderby")
            ' Only the listed column names are kept, compared in lower case. Any other value falls
            ' back to Create_Date before it is put into the ORDER BY.
            Select Case _OrderBy.ToLower()
                Case "create_Date", "from_name", "size", "title"
                Case Else
                    _OrderBy = "Create_Date"
            End Select
        End If

        ' With a "dr" value the rows are streamed through a reader, and the total comes from a
        ' separate count(*) over the same query. Without it the whole result is loaded into a
        ' DataTable and counted there.
        IsPaging = False
        If (Me.Request("dr") <> "") Then
            IsPaging = True

            _RecordCount = db.GetValue("select count(*) from (" & sSql & ") as a")
        End If

        ' The trailing "id desc" gives a fixed order among mails that share the same sort value,
        ' so page boundaries stay stable.
        sSql = sSql & " order by " & _OrderBy & " " & _Order & ",id desc"
        _PageSize = db.GetValue("select viewcount from tblUser where id=" & UserID)
        ' The user's viewcount is clamped: 0 or less becomes 15, and anything above 100 becomes
        ' 100.
        If _PageSize <= 0 Then _PageSize = 15
        If _PageSize > 100 Then _PageSize = 100

        If Me.Request("page") Is Nothing Then
            _Page = 1
        Else
            _Page = CLng(Me.Request("page"))
        End If

        ' A missing, zero or negative page number becomes page 1.
        If _Page <= 0 Then _Page = 1

        If IsPaging Then
            dr = db.GetReader(sSql)
        Else
            dt = db.GetTable(sSql)
        End If

        If IsPaging Then
        Else
            _RecordCount = dt.Rows.Count
        End If

        ' Integer division plus one extra page for a remainder gives the ceiling. For example, 37
        ' mails at 15 per page gives 2 + 1 = 3 pages.
        _PageCount = _RecordCount \ _PageSize

        If _RecordCount Mod (_PageSize) <> 0 Then _PageCount = _PageCount + 1

        ' A page past the end is pulled back to the last page. With 0 records _PageCount is 0, so
        ' the page stays 1.
        If (_Page > _PageCount And _PageCount > 0) Then _Page = _PageCount

        ' Page 2 of 37 gives iBegin=16 and iEnd=30. Page 3 gives iBegin=31 and iEnd=31+37-30-1=37.
        ' With 0 records iEnd becomes 0, so the row loop below runs no times.
        iBegin = (_Page - 1) * _PageSize + 1
        If _RecordCount >= _Page * _PageSize Then
            iEnd = _PageSize + iBegin - 1
        Else
            iEnd = iBegin + _RecordCount - _PageSize * (_Page - 1) - 1
        End If

        Dim sUnRead, sRead, sAttach, sNewMail As String
        sUnRead = Me.GetFieldValue("UN_READ")
        sRead = Me.GetFieldValue("READ")
        sAttach = Me.GetFieldValue("Attached")
        sNewMail = Me.GetFieldValue("new_mail")

        Dim row As MailInfo
        Dim sClass As String
        nNewEmail = 0

        Me.ltrMail.Text = ""

        If (IsPaging) Then
            ' The reader is forward-only, so the iBegin-1 rows before this page are read and
            ' thrown away first.
            For j As Int64 = 0 To iBegin - 2
                dr.Read()
            Next
        End If

        ' j is the 0-based row index, which is used both for DataTable access and to alternate the
        ' oRow/cRow classes.
        For j As Int64 = iBegin - 1 To iEnd - 1
            If (IsPaging) Then
                dr.Read()
                row = Me.GetMailInfo(dr)
            Else
                row = Me.GetMailInfo(dt.Rows(CInt(j)))

            End If
            If j Mod 2 = 0 Then
                sClass = "oRow"
            Else
                sClass = "cRow"
            End If
            ltrMail.Text &= String.Format("<tr class={0}>" & vbCrLf _
                            & "<td align=center><input name=id type=checkbox id=id value={1} onClick='CCA(this);'></td>" & vbCrLf _
                            & "<td align=center>", sClass, row.ID)
            If Not row.Read Then
                ltrMail.Text &= "<img width=14 height=11 src=images/status_5.gif alt=" & sUnRead & ">"
                nNewEmail += 1
            Else
                ltrMail.Text &= "<img width=14 height=11 src=images/status_6.gif alt=" & sRead & ">"
            End If
            ltrMail.Text &= "</td><td align=center>"
            If row.HasAttachment Then
                ltrMail.Text &= "<img width=13 height=11 src=images/flagnewatt.gif alt=" & sAttach & ">"
            Else
                ltrMail.Text &= "&nbsp;"
            End If
            ltrMail.Text &= "</td><td>"
            ' The sender is escaped for JavaScript, then for the HTML attribute, because it sits
            ' inside a quoted onclick string passed to sendTo.
            If _Folder <> BrisaTo.SysFolders.Outbox Then
                ltrMail.Text &= "<a href=# title=""" & sNewMail & """ onclick=""sendTo('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(row.FromName)) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(row.FromAddress)) & "');"">"
            End If
            If _Folder <> BrisaTo.SysFolders.Outbox Then
                If row.FromName = "" Then
                    ltrMail.Text &= Server.HtmlEncode(row.FromAddress)
                Else
                    ltrMail.Text &= Server.HtmlEncode(row.FromName)
                End If
            Else
                ' In the Outbox the column shows recipients instead of the sender, joined by "; "
                ' as Name<email>, or as the bare email when there is no name. Each part is
                ' HTML-encoded.
                n = ""
                If Not (row.Rcpt Is Nothing) Then
                    For i = 0 To row.Rcpt.Count - 1
                        If n <> "" Then n &= "; "
                        If row.Rcpt(i).Name <> "" Then
                            n &= Server.HtmlEncode(row.Rcpt(i).Name) & "&lt;" & Server.HtmlEncode(row.Rcpt(i).Email) & "&gt;"
                        Else
                            n &= Server.HtmlEncode(row.Rcpt(i).Email)
                        End If
                    Next
                End If
                ltrMail.Text &= n
            End If
            ' The read link carries folder, id and page, so the reader page can point back to the
            ' same listing page.
            ltrMail.Text &= "</a></td><td>" & _
                "<a href=""read.aspx?folder=" & _Folder & "&id=" & row.ID & "&page=" & _Page & """>" & Server.HtmlEncode(row.Subject) & "</a>"
            ltrMail.Text &= String.Format("<td align=center>{0}</td><td align=center>{1}</td></tr>", _
            Globals.PrintDate(row.CreateDate), Globals.FormatSize(row.Size))
        Next
        If (IsPaging) Then
            dr.Close()
            db.Close()
        End If

        Me.lblCnt.Text = Me.GetFieldValue("TOTAL_MAIL_CNT") & _RecordCount & ", " _
            & Me.GetFieldValue("NEW_MAIL_CNT") & ": " & nNewEmail

        ' The move list is filled only on the first request. On postbacks DoAction reads
        ' toFolder.SelectedValue from the posted form state.
        If Not IsPostBack Then
            Me.GetFolderList()
        End If

        ' These hidden fields post the current folder and page back with the form. Page_Load reads
        ' them through Request, which also searches form values.
        ClientScript.RegisterHiddenField("folder", _Folder)
        ClientScript.RegisterHiddenField("page", _Page)
    End Sub

    ''' <summary>
    ''' Delete (to Deleted), Kill, Empty and Move To, posted as act by the page's script (Empty also
    ''' by folder.aspx). The Inbox is tblMail and every other folder tblMail3: a move between the two
    ''' takes a new row, and so a new id, in the other table. The file follows its row; only Kill
    ''' and Empty free quota.
    ''' </summary>
    Private Sub DoAction(ByVal Act As String)
        ' The query only touches rows owned by the current user in the current folder. Folder 0 is
        ' read from tblMail and every other folder from tblMail3.
        Dim db As New LocalDataInterface()
        Dim sql As String = "select * from " & IIf(_Folder = 0, "tblMail", "tblMail3") & " where u_id=@u_id and folder_id=@folder_id"
        ' Empty keeps the single dummy id "0" so the loop below runs once. Its query has no id
        ' filter, so that one pass covers every row of the folder.
        Dim ids() As String = {"0"}
        If Act <> "empty" Then
            If Request.Form("id") = "" Then Return
            sql &= " and id=@id"
            ' Checkboxes that share the name "id" arrive as one comma-separated value, for example
            ' "12,15,20".
            ids = Request.Form("id").Split(","c)
        End If
        ' folder.aspx posts Empty with no folder list, so the list is read only for a move.
        Dim target As Long = BrisaTo.SysFolders.Deleted
        If Act = "move" Then target = CLng(toFolder.SelectedValue)
        For Each s As String In ids
            For Each r As DataRow In db.GetTable(sql, CommandType.Text, New Pair("@u_id", UserID), New Pair("@folder_id", _Folder), New Pair("@id", CLng(s))).Rows
                Dim eml As String = Me.Path & "\" & _Folder & "\" & r("id") & ".eml"
                Dim id As Long = r("id")
                ' Kill and Empty remove the database row through DelMail, passing its size and
                ' folder, and then delete the .eml file if it is present.
                If Act = "kill" OrElse Act = "empty" Then
                    BrisaTo.DB.BrisatoMail.DelMail(UserID, id, r("size"), _Folder)
                    If File.Exists(eml) Then File.Delete(eml)
                ElseIf target <> _Folder Then
                    ' True only when exactly one side is folder 0, meaning the mail changes table.
                    ' For example, moving id 42 from folder 0 to folder 7 inserts a new tblMail3
                    ' row, copies isread and create_date, and deletes the tblMail row. The file
                    ' 0\42.eml then becomes 7\<new id>.eml.
                    If (target = 0) <> (_Folder = 0) Then
                        id = BrisaTo.DB.BrisatoMail.NewMail(UserID, r("size"), target, Globals.CheckNull(r("title")), Globals.CheckNull(r("from_name")), Globals.CheckNull(r("from_address")), r("attach"))
                        db.DalCommands.ExecuteNonQuery("update " & IIf(target = 0, "tblMail", "tblMail3") & " set isread=@isread,create_date=@create_date where id=@id", _
                            CommandType.Text, New Pair("@isread", r("isread")), New Pair("@create_date", r("create_date")), New Pair("@id", id))
                        BrisaTo.DB.BrisatoMail.DeleteMail(r("id"), _Folder = 0)
                    Else
                        ' A move between two tblMail3 folders keeps the row and its id, so only
                        ' folder_id changes.
                        db.DalCommands.ExecuteNonQuery("update tblMail3 set folder_id=@folder_id where id=@id", CommandType.Text, New Pair("@folder_id", target), New Pair("@id", id))
                    End If
                    ' The target subfolder is created first so that File.Move has a destination
                    ' directory.
                    Directory.CreateDirectory(Me.Path & "\" & target)
                    If File.Exists(eml) Then File.Move(eml, Me.Path & "\" & target & "\" & id & ".eml")
                End If
            Next
        Next
    End Sub

    Private Sub GetFolderList()
        Dim db As LocalDataInterface
        Dim dt As DataTable
        Dim i As Integer
        Dim a As String()

        ' The labels are joined with "|" in reverse order so that a(i + 4) maps id 0 to INBOX, -1
        ' to DRAFT, -2 to OUTBOX, -3 to DELETED and -4 to TRASH.
        a = Split(Me.GetFieldValue("TRASH") & "|" & _
                Me.GetFieldValue("DELETED") & "|" & _
                Me.GetFieldValue("OUTBOX") & "|" & _
                Me.GetFieldValue("DRAFT") & "|" & _
                Me.GetFieldValue("INBOX"), "|")

        For i = 0 To -4 Step -1
            ' The current folder is left out so a mail cannot be moved onto itself. The same rule
            ' applies to user folders below.
            If i <> _Folder Then
                Me.toFolder.Items.Add(New ListItem(a(i + 4), i))
            End If
        Next

        db = New LocalDataInterface()

        dt = db.GetTable("select * from tblUserFolder where u_id=" & UserID)

        For i = 0 To dt.Rows.Count - 1
            If dt.Rows(i)("id") <> _Folder Then
                Me.toFolder.Items.Add(New ListItem(dt.Rows(i)("folder_name"), dt.Rows(i)("id")))
            End If
        Next
        dt.Dispose()

        db = Nothing
    End Sub

    ''' <summary>
    ''' One listed mail. Rcpt is filled only when the .eml file is parsed, so the Outbox column gets
    ''' recipients from the file.
    ''' </summary>
    Private Structure MailInfo
        Public ID As Int64
        Public Path As String
        Public Size As Int64
        Public Read As Boolean
        Public Subject As String
        Public FromName As String
        Public FromAddress As String
        Public CreateDate As Date
        Public FolderId As Int64
        Public HasAttachment As Boolean
        Public Rcpt As eAddressCollection
    End Structure

    ''' <summary>
    ''' Builds a MailInfo from a loaded table row. Stored columns are used when the title is already
    ''' cached and the folder is not the Outbox; otherwise the .eml file is parsed.
    ''' </summary>
    Private Function GetMailInfo(ByVal dr As DataRow) As MailInfo
        Dim p As New MailInfo
        p.ID = dr("id")
        p.Path = Me.Path & "\" & _Folder & "\" & p.ID & ".eml"

        ' A mail whose file is missing is shown with placeholder text and size 0. Its DataRow is
        ' marked deleted in the loaded table.
        If Not File.Exists(p.Path) Then
            p.Subject = "not existed"
            p.FromName = "none"
            p.FromAddress = "none"
            p.Size = 0
            dr.Delete()
        ElseIf Not IsDBNull(dr("title")) And _Folder <> BrisaTo.SysFolders.Outbox Then
            p.Subject = dr("title")
            ' A blank or whitespace-only stored title is shown as the NO_SUBJECT text.
            If p.Subject.Trim = "" Then
                p.Subject = Me.GetFieldValue("NO_SUBJECT")
            End If
            p.FromAddress = dr("from_address")
            p.FromName = dr("from_name")
            p.HasAttachment = dr("attach")
            p.Size = dr("size")
            p.Read = dr("isread")
            p.CreateDate = dr("create_date")
        Else

            Dim mime As MimeParser

            mime = New MimeParser(p.Path)

            p.Read = dr("isread")
            p.Size = dr("size")
            If mime.Subject = "" Then
                p.Subject = Me.GetFieldValue("NO_SUBJECT")
            Else
                p.Subject = mime.Subject
            End If
            p.FromAddress = mime.From.Email
            p.FromName = mime.From.Name
            p.CreateDate = dr("create_date")

            If Not (mime.To Is Nothing) Then
                p.Rcpt = mime.To
            End If

            p.HasAttachment = mime.Attachments.Count > 0

            mime = Nothing

            ' A NULL title means the columns were never filled. The parsed subject, sender and
            ' attachment flag are written back, cut to 255 by LeftStr, so later listings of that
            ' mail can skip parsing.
            If IsDBNull(dr("title")) Then
                Dim tblName As String
                Dim db As New LocalDataInterface()
                If _Folder = 0 Then
                    tblName = "tblMail"
                Else
                    tblName = "tblMail3"
                End If
                Try
                    db.DalCommands.ExecuteNonQuery("Update " & tblName & " set title=@title,from_name=@from_name,from_address=@from_address,attach=@attach where id=" & _
                            p.ID, _
                            CommandType.Text, _
                            New Pair("@title", LeftStr(p.Subject, 255)), _
                        New Pair("@from_name", LeftStr(p.FromName, 255)), _
                        New Pair("@from_address", LeftStr(p.FromAddress, 255)), _
                    New Pair("@attach", p.HasAttachment))
                Catch ex As Exception
                    ' A failed write-back passes the exception message to Globals.EndOut.
                    Globals.EndOut(ex.Message)
                End Try
                db = Nothing
            End If
        End If
        Return p
    End Function

    ''' <summary>
    ''' Same steps as the DataRow overload, but for the paging reader. A mail with a missing file
    ''' only gets placeholders, because a reader row cannot be marked deleted.
    ''' </summary>
    Private Function GetMailInfo(ByVal dr As SqlClient.SqlDataReader) As MailInfo
        Dim p As New MailInfo
        p.ID = dr("id")
        p.Path = Me.Path & "\" & _Folder & "\" & p.ID & ".eml"

        If Not File.Exists(p.Path) Then
            p.Subject = "not existed"
            p.FromName = "none"
            p.FromAddress = "none"
            p.Size = 0
        ElseIf Not IsDBNull(dr("title")) And _Folder <> BrisaTo.SysFolders.Outbox Then
            p.Subject = dr("title")
            If p.Subject.Trim = "" Then
                p.Subject = Me.GetFieldValue("NO_SUBJECT")
            End If
            p.FromAddress = dr("from_address")
            p.FromName = dr("from_name")
            p.HasAttachment = dr("attach")
            p.Size = dr("size")
            p.Read = dr("isread")
            p.CreateDate = dr("create_date")
        Else

            Dim mime As MimeParser

            mime = New MimeParser(p.Path)

            p.Read = dr("isread")
            p.Size = dr("size")
            If mime.Subject = "" Then
                p.Subject = Me.GetFieldValue("NO_SUBJECT")
            Else
                p.Subject = mime.Subject
            End If
            p.FromAddress = mime.From.Email
            p.FromName = mime.From.Name
            p.CreateDate = dr("create_date")

            If Not (mime.To Is Nothing) Then
                p.Rcpt = mime.To
            End If

            p.HasAttachment = mime.Attachments.Count > 0

            mime = Nothing

            ' The write-back uses a new LocalDataInterface and leaves the paging reader's db
            ' instance unused.
            If IsDBNull(dr("title")) Then
                Dim tblName As String
                Dim db As New LocalDataInterface()
                If _Folder = 0 Then
                    tblName = "tblMail"
                Else
                    tblName = "tblMail3"
                End If
                Try
                    db.DalCommands.ExecuteNonQuery("Update " & tblName & " set title=@title,from_name=@from_name,from_address=@from_address,attach=@attach where id=" & _
                            p.ID, _
                            CommandType.Text, _
                            New Pair("@title", LeftStr(p.Subject, 255)), _
                        New Pair("@from_name", LeftStr(p.FromName, 255)), _
                        New Pair("@from_address", LeftStr(p.FromAddress, 255)), _
                    New Pair("@attach", p.HasAttachment))
                Catch ex As Exception
                    Globals.EndOut(ex.Message)
                End Try
                db = Nothing
            End If
        End If
        Return p
    End Function

    ''' <summary>
    ''' Cuts S so that it fits n bytes in the machine's default encoding, not just n characters.
    ''' First it takes at most n characters, then drops one character at a time while the byte count
    ''' is over n. For example, with n=4, "ab" plus two 2-byte characters is 6 bytes, which is
    ''' trimmed to "ab" plus one such character, 4 bytes.
    ''' </summary>
    Private Function LeftStr(ByVal S As String, ByVal n As Integer) As String
        S = Microsoft.VisualBasic.Left(S, n)
        While System.Text.Encoding.Default.GetBytes(S).Length > n
            S = S.Substring(0, S.Length - 1)
        End While
        Return S
    End Function
End Class
