' Gathers helper functions for the rest of the program: null and empty checks, random numbers,
' Base64 line wrapping, searching and joining byte arrays, MD5 hex digests, cutting strings to a
' byte limit, checks on addresses and domains, turning an IP into a number, file size and change
' checks, and date text in mail header style. Byte conversions use Text.Encoding.Default, except
' MD5, which hashes UTF-8. UniteByte depends on ByteIndexOf, isDomain on IsEmail, and GetCST on
' GetMonthName.
Imports System.Text.RegularExpressions
Imports System.IO

Namespace Fun
Public Module [Global]
    Public Function CheckNull(ByVal Obj As Object) As Object
        If IsDBNull(Obj) Then
            If TypeOf Obj Is String Then
                Return ""
            ElseIf TypeOf Obj Is Integer Or TypeOf Obj Is Long Or TypeOf Obj Is Double Then
                Return 0
            ElseIf TypeOf Obj Is Boolean Then
                Return False
            Else
                Return ""
            End If
        Else
            Return Obj
        End If
    End Function
    Public Function IsEmpty(ByVal Obj As Object) As Boolean
        If IsNothing(Obj) Then
            Return True
        End If
        If IsDBNull(Obj) Then
            Return True
        End If
        ' Once Nothing and DBNull are ruled out, the value is converted to String and counts as
        ' empty when that text is empty.
        If CType(Obj, String) = "" Then
            Return True
        End If
        Return False
    End Function

    Public Function GetRndNum(ByVal Min As Integer, ByVal Max As Integer) As Integer
        Randomize()
        ' Rnd lies in [0,1), so the result runs from Min to Max inclusive: with Min=1 and Max=6,
        ' Int gives 0 to 5 and the result is 1 to 6. Randomize reseeds from the timer on every
        ' call.
        Return (Int((Max - Min + 1) * Rnd()) + Min)
    End Function

    Public Function Base64Message(ByVal msg As String) As String
        Dim msgbyte As Byte() = Text.Encoding.Default.GetBytes(msg)
        Dim i As Integer
        Dim length As Integer
        Dim sb As New Text.StringBuilder
        length = msgbyte.Length
        ' Each 57-byte chunk encodes to 76 Base64 characters. A 120-byte message gives chunks of
        ' 57, 57 and 6 bytes, with CRLF after the first two only; an empty message gives an empty
        ' string.
        For i = 0 To length - 1 Step 57
            If length - i > 57 Then
                sb.Append(Convert.ToBase64String(msgbyte, i, 57) & vbCrLf)
            Else
                sb.Append(Convert.ToBase64String(msgbyte, i, length - i))
            End If

        Next
        Return sb.ToString
    End Function
    Public Function ByteIndexOf(ByRef Buf() As Byte, ByVal Dest As String) As Integer
        Return ByteIndexOf(Buf, System.Text.Encoding.Default.GetBytes(Dest))
    End Function
    Public Function CAdd(ByRef I As Integer) As Integer
        I += 1
        Return I - 1
    End Function
    Public Function ByteIndexOf(ByRef Buf() As Byte, ByVal Buf3() As Byte) As Integer
        Dim I, Idx, J, Index As Integer
        Dim IsOK As Boolean
        While True
            ' Finds the next occurrence of the pattern's first byte from Index onward; Buf3 must
            ' not be empty, because Buf3(0) is read.
            Idx = Array.IndexOf(Buf, Buf3(0), Index)
            ' Stops with -1 when the first byte is not found or when the pattern would run past
            ' the end of Buf.
            If Idx = -1 Or Idx > Buf.Length - Buf3.Length Then Return -1
            IsOK = True
            For J = 1 To Buf3.Length - 1
                If Buf(Idx + J) <> Buf3(J) Then
                    Index += 1
                    IsOK = False
                    Exit For
                End If
            Next
            If IsOK Then Return Idx
        End While
        Return -1
    End Function
    Public Sub Temp()
        MsgBox(Now.ToUniversalTime.ToString("r", Globalization.DateTimeFormatInfo.CurrentInfo), MsgBoxStyle.Information)
    End Sub
    ''' <summary>
    ''' 拼合字符
    ''' </summary>
    Public Function UniteByte(ByVal Buf1() As Byte, ByVal Buf2() As Byte, Optional ByVal ignoreNull As Boolean = False) As Byte()
        Dim Endidx As Integer
        If ignoreNull Then
            ' With ignoreNull set, Buf1 is treated as ending at its first NUL byte: for
            ' {65,66,0,0} and {67}, Endidx is 2 and the result is {65,66,67}.
            Endidx = BrisaTo.Fun.ByteIndexOf(Buf1, ControlChars.NullChar)
            If Endidx = 0 Then
                ' A NUL at position 0 means Buf1 holds nothing, so the Buf2 array itself is
                ' returned.
                Return Buf2
            ElseIf Endidx = -1 Then
                Endidx = Buf1.Length
            End If
        Else
            Endidx = Buf1.Length
        End If
        Dim Buf3(Endidx + Buf2.Length - 1) As Byte
        Array.Copy(Buf1, 0, Buf3, 0, Endidx)
        Array.Copy(Buf2, 0, Buf3, Endidx, Buf2.Length)
        Return Buf3
    End Function
    ''' <summary>
    ''' 获取临时Eml邮件名
    ''' </summary>
    Public Function GetTempEmlFile(Optional ByVal Prefix As String = "") As String
        Dim TempFileName As String = BinPath & "\temp\"
        If Not Directory.Exists(TempFileName) Then
            Directory.CreateDirectory(TempFileName)
        End If
        TempFileName = BinPath & "\temp\" & Prefix & System.Guid.NewGuid.ToString & ".eml"
        ' Draws a new GUID until no file with that name exists; the file itself is not created
        ' here.
        While File.Exists(TempFileName)
            TempFileName = BinPath & "\temp\" & Prefix & System.Guid.NewGuid.ToString & ".eml"
        End While
        Return TempFileName
    End Function
    ''' <summary>
    ''' MD5 16=16位小写 32=32位小写
    ''' </summary>
    Public Function MD5(ByVal strSource As String, Optional ByVal Code As Int16 = 32) As String
        Dim I As Integer
        Dim bytSource() As Byte
        Dim HeStr As String = ""
        bytSource = New Text.UTF8Encoding().GetBytes(strSource)
        Dim bytResult As Byte() = CType(System.Security.Cryptography.CryptoConfig.CreateFromName("MD5"), System.Security.Cryptography.HashAlgorithm).ComputeHash(bytSource)
        Dim hex As String
        Select Case Code
            Case 16
                ' Bytes 4 to 11 give 8 bytes, which make 16 hex characters from the middle of the
                ' 32-character form.
                For I = 4 To 11
                    hex = Conversion.Hex(bytResult(I)).ToLower
                    ' Conversion.Hex drops the leading zero, so single-digit values are padded:
                    ' byte 10 gives "a", which becomes "0a".
                    HeStr += IIf(hex.Length = 1, "0", "") & hex
                Next
            Case 32
                For I = 0 To 15
                    hex = Conversion.Hex(bytResult(I)).ToLower
                    HeStr += IIf(hex.Length = 1, "0", "") & hex
                Next
            Case Else
                For I = 0 To bytResult.Length - 1
                    hex = Conversion.Hex(bytResult(I)).ToLower
                    HeStr += IIf(hex.Length = 1, "0", "") & hex
                Next
        End Select
        Return HeStr
    End Function
    ''' <summary>
    ''' 截取字符串
    ''' </summary>
    ''' <remarks>截取字符串 生成不大于n字节的字符串</remarks>
    Public Function LeftStr(ByVal S As String, ByVal n As Integer) As String
        S = Left(S, n)
        ' Left first cuts the string to n characters; then one character at a time is dropped
        ' until the encoded byte count fits. Where the encoding uses two bytes per Chinese
        ' character, three of them with n=5 start at 6 bytes and end as two characters, 4 bytes.
        While StrSize(S) > n
            S = S.Substring(0, S.Length - 1)
        End While
        Return S
    End Function
    ''' <summary>
    ''' 返回字符串大小
    ''' </summary>
    ''' <remarks>返回字符串大小</remarks>
    Public Function StrSize(ByVal msg As String) As Integer
        Return Text.Encoding.Default.GetByteCount(msg)
    End Function
    ''' <summary>
    ''' 获取邮件域名称
    ''' </summary>
    ''' <remarks>获取邮件域名称</remarks>
    Public Function GetDomain(ByVal Email As String) As String
        Dim I As Integer = Email.IndexOf("@")
        ' Needs an "@" that is neither first nor last: "ab@cd" gives "cd", while "@cd" and "ab@"
        ' give an empty string.
        If I > 0 And I < Email.Length - 1 Then
            Return Email.Substring(I + 1)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' 检查文件是否修改,若修改返回True
    ''' </summary>
    Public Function FileChanged(ByVal FileName As String, ByRef dtLastTime As Date) As Boolean
        If Not IO.File.Exists(FileName) Then
            Return False
        End If
        Dim fInfo As IO.FileInfo = New IO.FileInfo(FileName)
        Dim LastTime As Date = fInfo.LastWriteTime
        ' Only a strictly newer write time counts, and dtLastTime is updated so that the next call
        ' compares against it. A missing file returns False and leaves dtLastTime unchanged.
        If LastTime > dtLastTime Then
            dtLastTime = LastTime
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 检查是否是Email
    ''' </summary>
    Public Function IsEmail(ByVal inputEmail As String) As Boolean

        ' The local part allows letters, digits, "_", "-" and dots. The domain is either labels
        ' separated by dots or a bracketed first three IP octets, and it ends with 2-4 letters or
        ' 1-3 digits and an optional "]".
        Dim regemail As Regex = New Regex("^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
        Return regemail.IsMatch(inputEmail)
    End Function
    ''' <summary>
    ''' 获取IP总量
    ''' </summary>
    Public Function IPValue(ByVal IP As String) As Long
        Dim I As Integer
        Dim strName() As String = Split(IP, ".")
        Dim Value As Long
        For I = 0 To UBound(strName)
            Value += ((256) ^ (3 - I)) * CInt(strName(I))
        Next I

        Return Value - 1
    End Function
    ''' <summary>
    ''' 获取文件大小
    ''' </summary>
    Public Function GetFileSize(ByVal File As String) As Long
        Try
            Dim FS As New System.IO.FileStream(File, IO.FileMode.Open, IO.FileAccess.Read)
            ' Any exception, such as a missing file, leaves the return value at its Long default
            ' of 0.
            GetFileSize = FS.Length
            FS.Close()
            FS = Nothing
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' 检查是否是域名
    ''' </summary>
    Public Function isDomain(ByVal inputEmail As String) As Boolean
        ' Puts a fixed local part in front, so the domain half of IsEmail's pattern does the
        ' checking.
        Return IsEmail("a@" & inputEmail)
    End Function
    ''' <summary>
    ''' GMT字符
    ''' </summary>
    Public Function GetCST(Optional ByVal dt As Date = #1/1/1000#) As String
        If dt = #1/1/1000# Then
            dt = Now
        End If
        ' The default #1/1/1000# stands for the current local time. The text is built from the
        ' first three letters of the English day name, the unpadded day, the month from
        ' GetMonthName, the year and the time. The zzz offset follows with its colon removed, so
        ' +08:00 becomes +0800.
        Return dt.DayOfWeek.ToString.Substring(0, 3) & ", " & dt.Day.ToString & " " & GetMonthName(dt.Month) & " " & dt.Year.ToString & dt.ToString(" HH:mm:ss ") & dt.ToString("zzz").Replace(":", "")
    End Function
    ''' <summary>
    ''' 获取月份名称
    ''' </summary>
    ''' <param name="Month">月份</param>
    Private Function GetMonthName(ByVal Month As Integer) As String
        Dim sMonth() As String = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        ' Month runs from 1 to 12 and maps to indexes 0 to 11.
        Return sMonth(Month - 1)
    End Function
    ''' <summary>
    ''' 获取星期
    ''' </summary>
    Private Function GetWeekName(ByVal Week As Integer) As String
        Dim sWeek() As String = {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"}
        Return sWeek(Week)
    End Function

End Module
End Namespace
