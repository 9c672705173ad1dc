' Builds an address picker with two protected strings: _Line1 holds the book tabs and _Line2 holds
' the clickable list. It shows either the public list of users in the current domain or the user's
' personal address book. The choice depends on the act query value and the domain's
' show_common_list flag. Each entry calls a client-side selectIt with its name and address, which
' are JavaScript-escaped by JsStringEncode.
Imports System.Data.SqlClient
Imports BrisaTo.Data.SqlClient
Imports BrisaTo.Fun
Public Class address_list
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
    ''' _Line1 shows the active book in bold and the other as a link; the public tab appears only
    ''' when the domain allows it.
    ''' </summary>
    Protected _Line1 As String
    Protected _Line2 As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtg As SqlDataReader
        Dim IsPerson As Boolean
        Dim objDal As New LocalDataInterface, act As String, ShowCommon As Boolean
        ' The domain is the text after the @ in Email, with quotes doubled before it is placed in
        ' the SQL literal.
        ShowCommon = CType(objDal.GetValue("select show_common_list from tblDomain where domain='" & Email.Substring(Email.IndexOf("@") + 1).Replace("'", "''") & "'"), Boolean)

        act = Trim(Request("act"))
        If act = "p" Then
            IsPerson = False
        Else
            IsPerson = True
        End If

        ' IsPerson True means the domain user list is shown. If the domain hides that list, the
        ' page falls back to the personal book; for example, act empty and ShowCommon False gives
        ' the personal book.
        If IsPerson = True And ShowCommon = False Then IsPerson = False

        If IsPerson = False Then
            If ShowCommon Then _Line1 = vbTab & vbTab & vbTab & "<td><a href=""address_list.aspx"">" & GetFieldValue("PUBLIC_ADDR_BOOK") & "</a></td>"
            _Line1 = _Line1 + vbTab & vbTab & vbTab & vbTab & "<td><b>" & GetFieldValue("PERSONAL_ADDR_BOOK") & "</b></td>"
        Else
            If ShowCommon Then _Line1 = vbTab & vbTab & vbTab & "<td>" & GetFieldValue("PUBLIC_ADDR_BOOK") & "</td>"
            _Line1 = _Line1 + vbTab & vbTab & vbTab & "<td><a href=""address_list.aspx?act=p"">" & GetFieldValue("PERSONAL_ADDR_BOOK") & "</a></td>"
        End If

        If ShowCommon Then
            ' colspan 2 spans the two header cells present when the public tab is shown.
            _Line2 = "<td colspan=2>"
        Else
            _Line2 = "<td>"
        End If
        If IsPerson = False Then
            ' all_Name is aliased to user_name so the loop reads both sources the same way.
            dtg = objDal.GetReader("select all_Name as user_name,email from tblAddress where u_id=" & UserID & " order by all_name")
        Else
            ' Only enabled users are listed whose out_date is null or still in the future.
            dtg = objDal.GetReader("select user_name,email from tblUser where domain='" & Email.Substring(Email.IndexOf("@") + 1).Replace("'", "''") & "' and Enabled<>0 and (out_date is null or out_date>getDate()) order by user_name")
        End If
        While dtg.Read
            ' An entry with an empty name falls back to its email address as the display text.
            Dim displayName As String = Convert.ToString(IIf(IsEmpty(dtg("user_name")), dtg("email"), dtg("user_name")))
            Dim mailAddress As String = Convert.ToString(dtg("email"))
            _Line2 &= String.Format("<span style='CURSOR:hand' onclick='selectIt(""{0}"",""{1}"");'><u>{2}</u></span><br>", JsStringEncode(displayName), JsStringEncode(mailAddress), Server.HtmlEncode(displayName))
        End While
        _Line2 = _Line2 + "</td>"

        dtg.Close()
        objDal = Nothing

        If Request("from") = "open" Then
            _Line2 += "<script>document.from1.fromwindow.value='open';</script>"
        End If
    End Sub

    Private Shared Function JsStringEncode(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            If Char.IsLetterOrDigit(c) OrElse c = "@"c OrElse c = "."c OrElse c = "-"c OrElse c = "_"c OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(Convert.ToInt32(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

End Class
