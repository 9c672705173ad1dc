Namespace toExcel
    ''' <summary>
    ''' Sends a DataGrid's header and rows to the browser as a comma-separated file to download.
    ''' </summary>
    Public Class DataGridToCSV
        ''' <summary>
        ''' Each row becomes one line; a cell's text loses its HTML tags and entities, and a value
        ''' holding a comma, quote or line break is quoted.
        ''' </summary>
        Public Sub GenerateFile(ByVal Page As System.Web.UI.Page, ByVal Grid As DataGrid, ByVal FileName As String)
            Dim sb As New StringBuilder
            Dim header As New ArrayList
            For Each col As DataGridColumn In Grid.Columns
                If col.Visible Then header.Add(Field(col.HeaderText))
            Next
            sb.Append(String.Join(",", CType(header.ToArray(GetType(String)), String()))).Append(vbCrLf)
            For Each item As DataGridItem In Grid.Items
                Dim cells As New ArrayList
                For Each cell As TableCell In item.Cells
                    cells.Add(Field(cell.Text))
                Next
                sb.Append(String.Join(",", CType(cells.ToArray(GetType(String)), String()))).Append(vbCrLf)
            Next
            With Page.Response
                .Clear()
                .ContentType = "application/vnd.ms-excel"
                .ContentEncoding = Encoding.UTF8
                .AddHeader("Content-Disposition", "attachment; filename=" & FileName)
                .BinaryWrite(Encoding.UTF8.GetPreamble())
                .Write(sb.ToString())
                .End()
            End With
        End Sub

        Private Shared Function Field(ByVal Html As String) As String
            Dim s As String = HttpUtility.HtmlDecode(Regex.Replace(Html & "", "<[^>]*>", "")).Replace(ChrW(160), " ").Trim()
            If s.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then s = """" & s.Replace("""", """""") & """"
            Return s
        End Function
    End Class
End Namespace
