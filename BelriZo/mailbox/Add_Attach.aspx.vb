' Lets the user manage a temporary attachment folder from a popup window. On the first request it
' lists the folder's files. On a postback it deletes the checked files when the request carries
' act=del, and otherwise saves an uploaded file. After each change it rebuilds the list. The
' listing also emits a script that writes the comma-separated file names into the opener window's
' "attachedfiles" field of form "msg", so that field stays in step with the folder.
Option Strict Off

Imports System.IO

Partial Public Class Add_Attach
    Inherits PageBaseMailbox

#Region "Web Form Designer Generated Code"

    ''' <summary>
    ''' Shadows the base members so the page gets the current context's profile and application
    ''' object with their concrete types.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return MyBase.Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(MyBase.Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property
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
    ''' The first request only renders the list. On postbacks the act query value chooses between
    ''' deleting and uploading, and both paths re-render the list themselves after a change.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            LoadFiles()
        ElseIf Request("act") = "del" Then
            Delete()
        Else
            PostData()
        End If

    End Sub
    ''' <summary>
    ''' Builds one table row per file and counts files and bytes as it goes. Then it puts a total
    ''' row in front, e.g. files of 100 and 250 bytes give "2" and "350". When the folder is
    ''' missing, the output is just a zero-total row and an empty name list.
    ''' </summary>
    Private Sub LoadFiles()

        Dim folder As String = Globals.AttachTempPath
        Dim files_name As String
        Dim files_count As Long
        Dim files_size As Long
        Literal1.Text = ""
        If System.IO.Directory.Exists(folder) = True Then
            Dim d As DirectoryInfo = New DirectoryInfo(folder)
            For Each fi As FileInfo In d.GetFiles()
                files_count += 1
                files_size += fi.Length
                ' Commas in names become "|" in the checkbox value because several checked boxes
                ' reach the server as one comma-joined value. Delete splits on commas and then
                ' turns "|" back into ",".
                Literal1.Text += String.Format("<tr>        <td align=left><input type=checkbox name=""del"" value=""{0}""></td>        <td>{1}</td>        <td>{2}</td>        <td>{3}</td>        </tr>", Server.HtmlEncode(fi.Name.Replace(",", "|")), Server.HtmlEncode(fi.Name), Server.HtmlEncode(fi.Extension), fi.Length)
                ' Joins names with ", ", e.g. "a.txt, b.doc", for the opener's field.
                files_name &= IIf(files_name <> "", ", ", "") & fi.Name
            Next
            d = Nothing
        End If

        Me.Literal1.Text = "<tr><td class=""sum"">" & GetFieldValue("TOTAL") & "</td><td class=""sum"">" & files_count & " " & GetFieldValue("ATTACHMENT") & "</td><td class=""sum"">-</td><td class=""sum"">" & files_size & "</td></tr>" & Me.Literal1.Text & "" & vbCrLf & _
"<script language=""JavaScript"">" & vbCrLf & _
"<!--" & vbCrLf & _
"opener.document.forms[""msg""].elements[""attachedfiles""].value = """ & JsStringEncode(files_name) & """;" & vbCrLf & _
"//-->" & vbCrLf & _
"</script>" & vbCrLf
    End Sub
    Private Shared Function JsStringEncode(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Dim sb As New System.Text.StringBuilder(s.Length)
        For Each c As Char In s
            Dim code As Integer = AscW(c)
            If code < 32 OrElse code = &H2028 OrElse code = &H2029 OrElse c = "\"c OrElse c = """"c OrElse c = "'"c OrElse c = "<"c OrElse c = ">"c OrElse c = "&"c Then
                sb.AppendFormat("\u{0:x4}", code)
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    Private Sub Delete()
        Dim del As String = Me.Request("del")
        Dim folder As String = Globals.AttachTempPath
        ' In Visual Basic a string compared to Nothing also matches "", so an empty or missing
        ' selection does nothing and leaves the list unrendered.
        If del <> Nothing Then
            Dim items() As String = Split(del, ",")
            Dim i As Integer
            For i = 0 To UBound(items)
                ' Restores commas encoded by LoadFiles, e.g. "x|y.txt" becomes "x,y.txt".
                items(i) = items(i).Replace("|", ",")
                ' A file is removed only when its name passes Globals.ValidFilename and it exists.
                ' Any other selected name is skipped without notice.
                If Globals.ValidFilename(items(i)) AndAlso File.Exists(folder & "\" & items(i)) Then
                    File.Delete(folder & "\" & items(i))
                End If
            Next
            LoadFiles()
        End If
    End Sub

    Private Sub PostData()
        With Me.uploadfile
            ' A zero length means no file was chosen, so nothing is saved and no list is rendered.
            If .PostedFile.ContentLength > 0 Then
                ' Keeps only the name part, since some browsers send the full client path.
                Dim fn As String = IO.Path.GetFileName(.PostedFile.FileName)
                If Globals.ValidFilename(fn) Then
                    Dim folder As String = Globals.AttachTempPath
                    ' Creates the folder on first upload so SaveAs has a target.
                    If System.IO.Directory.Exists(folder) = False Then
                        System.IO.Directory.CreateDirectory(folder)
                    End If
                    .PostedFile.SaveAs(folder & fn)
                    LoadFiles()
                End If
            End If
        End With
    End Sub

End Class
