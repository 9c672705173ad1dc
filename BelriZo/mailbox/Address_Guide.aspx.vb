' Lets a signed-in user export their address entries to a CSV file and import them back from one.
' Export reads the user's tblAddress rows, writes a header line plus one quoted line per row to a
' temp file, and hands it to Disk.DownFile. Import saves the upload to the same temp path, and
' ImportCSVFile pulls fields one by one through GetCSVItem's character state machine. It skips the
' first eight fields as the header and inserts every later group of eight as one row, optionally
' deleting same-name rows first. Page_Load only sets the localized captions on first load.
Imports System.Data.SqlClient

Imports System.Data.OleDb
Partial Class mailbox_Address_Guide
    Inherits PageBaseMailbox


    Protected Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        ' An empty or missing upload does nothing: no import and no redirect.
        If file1.PostedFile.ContentLength > 0 Then
            ' Import and export build the same per-user temp path from Email, so both handlers
            ' write to one file name.
            Dim sFile As String = Globals.TempPath & "\" & Me.Email & "_address.csv"
            file1.PostedFile.SaveAs(sFile)
            ImportCSVFile(sFile, chkOverwrite.Checked)
            System.IO.File.Delete(sFile)
            Globals.EndTo(GetFieldValue("IMPORT_OK"), Page.ResolveUrl("Address.aspx"), False)
        End If
    End Sub

    Private Sub Import(ByVal sFile As String)
        Dim cnn As New OleDbConnection("Provider=Microsoft Text Driver (*.txt; *.csv); Data source=" & System.IO.Path.GetDirectoryName(sFile) & ";")
    End Sub


    Protected Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim sFile As String = Globals.TempPath & "\" & Me.Email & "_address.csv"
        Dim db As New LocalDataInterface

        ' The column order matches the header below and ImportCSVFile's param0..param7 insert
        ' order, so an exported file can be imported again.
        Dim dt As DataTable = db.GetTable("select [all_Name],Email,Mobile,tel_work,tel_home,msn,qq,[remark] from tblAddress where u_id=" & UserID)
        ' Encoding.Default is also used by ImportCSVFile's reader, so the same server reads back
        ' what it wrote.
        Dim sw As New System.IO.StreamWriter(sFile, False, System.Text.Encoding.Default)
        Dim sBuf As String = """Name"",""Email"",""Mobile"",""Office_Tel"",""Home_Tel"",""MSN"",""QQ"",""Remark"""
        sw.WriteLine(sBuf)
        Dim i, j As Integer
        For i = 0 To dt.Rows.Count - 1
            sBuf = ""
            For j = 0 To dt.Columns.Count - 1
                ' Every value is quoted and inner quotes are doubled; for example, He said "hi"
                ' becomes "He said ""hi""", followed by a comma.
                sBuf &= """" & Globals.CheckNull(dt.Rows(i)(j)).Replace("""", """""") & ""","
            Next
            ' Drops the trailing comma left by the last column.
            sBuf = sBuf.Substring(0, sBuf.Length - 1)
            sw.WriteLine(sBuf)
        Next
        sw.Close()
        Disk.DownFile(sFile)
    End Sub


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            btnExport.Text = GetFieldValue("EXPORT")
            btnImport.Text = GetFieldValue("IMPORT")
            lblTitle.Text = GetFieldValue("IMPORT") & "/" & GetFieldValue("EXPORT")
            chkOverwrite.Text = GetFieldValue("OVERWRITE")
        End If
    End Sub

    ''' <summary>
    ''' Fields are grouped by count alone, so each line must hold exactly eight fields for later
    ''' rows to line up with the columns.
    ''' </summary>
    Private Sub ImportCSVFile(ByVal sFile As String, ByVal bOverWriter As Boolean)
        Dim fRead As New IO.StreamReader(sFile, System.Text.Encoding.Default)
        Dim noEOL As Boolean
        Dim db As New LocalDataInterface
        Dim Values As New ArrayList
        Dim s As String
        Dim IsTitle As Integer = 0
        Dim ItemID As Integer = 0
        ' An empty file never enters the loop.
        noEOL = fRead.EndOfStream
        Try


            While Not noEOL

                If noEOL Then Exit While
                s = GetCSVItem(fRead, noEOL)
                ' IsTitle is 0 while the first eight fields (the header) are read, so they are
                ' never added to Values.
                If IsTitle > 0 Then
                    ' An empty field is stored as DBNull. GetCSVItem returns Nothing when it kept
                    ' no characters, and VB treats that as equal to "".
                    Values.Add(New Pair("param" & ItemID, IIf(s = "", DBNull.Value, s)))
                End If
                ItemID += 1
                ' After the eighth field IsTitle is 1 for the header, so nothing is written. From
                ' the second group on, IsTitle is above 1 and the row is written.
                If ItemID Mod 8 = 0 Then
                    IsTitle += 1
                    ItemID = 0
                    If IsTitle > 1 Then
                        ' Overwrite deletes this user's rows whose all_name equals the incoming
                        ' first field, using only param0 from Values.
                        If bOverWriter Then db.DalCommands.ExecuteNonQuery("delete from tblAddress where u_id=" & UserID & " and all_name=@param0", CommandType.Text, Values)
                        Try
                            ' A failed insert is swallowed, so later rows are still imported.
                            db.DalCommands.ExecuteNonQuery("Insert into tblAddress (u_id,all_name,email,mobile,tel_work,tel_home,msn,qq,remark) values(" & UserID & ",@param0,@param1,@param2,@param3,@param4,@param5,@param6,@param7)", CommandType.Text, Values)
                        Catch ex As Exception
                        End Try
                    End If
                    Values.Clear()
                End If
                noEOL = fRead.EndOfStream
            End While
        Catch ex As Exception
        End Try
        fRead.Close()
        fRead.Dispose()
    End Sub

    Private Function Input(ByVal nRead As Integer, ByVal fRead As IO.StreamReader) As String
        ' At end of stream ReadBlock fills fewer characters and the rest stay ChrW(0), which the
        ' final check in GetCSVItem excludes.
        Dim buf(nRead - 1) As Char
        fRead.ReadBlock(buf, 0, nRead)
        Return New String(buf)
    End Function

    Public Function GetCSVItem(ByVal fRead As IO.StreamReader, ByVal EOL As Boolean)
        Dim buf As String
        EOL = True
        Dim dblExc As Boolean = False
        Dim CornerChar As String

        Dim iState As Integer
        Dim sReturn As String = Nothing

        iState = 1

        While Not fRead.EndOfStream
            Select Case iState

            Case 1
                ' Example for "a""b",: the leading quote goes to state 2, the doubled quote
                ' becomes one kept quote through state 3, and the comma after the closing quote
                ' ends the field in state 11, giving a"b.
                buf = Input(1, fRead) '先取第一个字符,一定是字段值的第一个字符
                If buf = """" Then
                    iState = 2 '是引号,转向带引号子过程
                    buf = Input(1, fRead) '再取一个字符,但可能已经不是原来的一个了取一个字符
                Else
                    iState = 11 '不是引号
                End If
            Case 2 ' 带引号状态
                If buf = """" Then '如果取到的是一个引号,转向出现一个引号状态
                    iState = 3
                Else '如果取到任何其它字符,总是作为字段值的一部分保存起来
                    sReturn &= buf
                End If
                buf = Input(1, fRead) '再取一个字符
            Case 3 '出现一个引号的状态,可能是字段值的右引号,也可能只是出现在字段中的引号
                If buf = """" Then '又出现一个引号
                    sReturn &= buf '保存起来作为字段值的一部分

                    iState = 2 '回到前一个状态
                    buf = Input(1, fRead) '再取一个字符
                Else '如果不是连续的第二个引号那么前一个引号是右引号
                    iState = 11 '转向只有右引号的状态
                End If
            Case 11
                If buf = "," Then ' 如果取到一个分隔符（逗号）
                    EOL = False
                    Exit While
                ElseIf buf = vbCr Or buf = vbLf Then '如果行分隔符,保存之,转向特殊状态21
                    dblExc = True

                    iState = 21
                    CornerChar = buf
                Else
                    ' Outside quotes, ab""c yields ab"c, because state 12 skips one quote that
                    ' directly follows a kept quote.
                    sReturn &= buf '如果是一个普通字符,保存
                    If buf = """" Then
                        iState = 12 '至此一定是前一个状态的那个右引号
                    End If
                End If
                If iState <> 21 Then buf = Input(1, fRead) '再取
            Case 12
                If buf = """" Then '如果又取到一个引号
                    buf = Input(1, fRead)
                End If
                iState = 11 '不是连续的第二个引号
            Case 21
                ' Only a CR LF or LF CR pair is taken as one break: the next character is read
                ' only when it is the other break character.
                If ChrW(fRead.Peek) <> CornerChar And (fRead.Peek = 10 Or fRead.Peek = 13) Then
                    '如果行分隔符是回车换行,处理第二个符号
                    Input(1, fRead)
                End If
                ' The field ends at a line break, with the break consumed and not kept.
                Exit While
            End Select
        End While
        ' The last character of a file that ends without a line break is read but not yet taken.
        If iState = 11 AndAlso fRead.EndOfStream AndAlso buf <> "," AndAlso buf <> vbCr AndAlso buf <> vbLf AndAlso buf <> ChrW(0) Then sReturn &= buf

        Return sReturn
    End Function

    ''' <summary>
    ''' Shadows the base member with a version typed as DefaultProfile, cast from Context.Profile.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base member with a version typed as BelriZo.Global, cast from
    ''' Context.ApplicationInstance.
    ''' </summary>
    Protected Overloads ReadOnly Property ApplicationInstance() As BelriZo.Global
        Get
            Return CType(Context.ApplicationInstance, BelriZo.Global)
        End Get
    End Property

End Class
