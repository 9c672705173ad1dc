' The TDS side of the SQL Server stand-in: PRELOGIN without encryption, LOGIN7, SQL batches,
' RPC (sp_executesql and named procedures) and attention, answered with result sets, row counts,
' return status and errors.
Class TdsSession
    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As IO.Stream
    Private ReadOnly Engine As Engine
    Private ReadOnly Vars As New Dictionary(Of String, Object)
    Private PacketSize As Integer = 4096
    ''' <summary>
    ''' Every column and the database report this one fixed collation, where SQL Server sends each
    ''' column's actual collation.
    ''' </summary>
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(client As TcpClient, engine As Engine)
        Me.Client = client
        Me.Stream = client.GetStream()
        Me.Engine = engine
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Integer, payload() As Byte = ReadMessage(type)
                If payload Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login(payload)
                    Case &H1 : Batch(payload)
                    Case &H3 : Rpc(payload)
                    Case &H6
                        Dim w As New TokenWriter
                        w.Done(&HFD, &H20, 0, 0)
                        Send(w)
                    Case Else
                        Dim w As New TokenWriter
                        w.Done(&HFD, 0, 0, 0)
                        Send(w)
                End Select
            Loop
        Catch ex As IO.IOException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            Client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Integer) As Byte()
        Dim data As New IO.MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(header) Then Return Nothing
            type = header(0)
            ' On a reset-connection flag this stub clears only the session variables, whereas SQL
            ' Server resets the whole session state before the request.
            If (header(1) And 8) <> 0 Then Vars.Clear() ' connection reset
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadFull(body) Then Return Nothing
            data.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return data.ToArray()
        Loop
    End Function

    Private Function ReadFull(buffer() As Byte) As Boolean
        Dim n = 0
        While n < buffer.Length
            Dim r = Stream.Read(buffer, n, buffer.Length - n)
            If r <= 0 Then Return False
            n += r
        End While
        Return True
    End Function

    Private Sub Send(w As TokenWriter, Optional type As Byte = 4)
        Dim data() = w.ToArray()
        Dim pos = 0, id As Byte = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = type
            packet(1) = If(last, 1, 0)
            packet(2) = CByte((n + 8) >> 8)
            packet(3) = CByte((n + 8) And &HFF)
            ' The SPID bytes of the header stay zero here, where SQL Server puts the session's id.
            packet(6) = id
            Array.Copy(data, pos, packet, 8, n)
            Stream.Write(packet, 0, packet.Length)
            pos += n
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
        Stream.Flush()
    End Sub

    Private Sub PreLogin()
        ' options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS; then their data
        Dim w As New TokenWriter
        Dim lengths() As Integer = {6, 1, 1, 4, 1}
        Dim offset = lengths.Length * 5 + 1
        For i = 0 To lengths.Length - 1
            w.B(i) : w.B(offset >> 8) : w.B(offset And &HFF) : w.B(0) : w.B(lengths(i))
            offset += lengths(i)
        Next
        w.B(&HFF)
        w.Bytes({&HF, 0, &H7, &HD0, 0, 0})
        w.B(2) : w.B(0) : w.I32(0) : w.B(0)
        Send(w)
    End Sub

    ''' <summary>
    ''' Unlike SQL Server, which checks the login and refuses a bad one with error 18456, this stub
    ''' never reads the user name or password and accepts every LOGIN7.
    ''' </summary>
    Private Sub Login(p() As Byte)
        Dim size = BitConverter.ToInt32(p, 8)
        If size >= 512 AndAlso size <= 32767 Then PacketSize = size
        Dim dbName = Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, 68), BitConverter.ToUInt16(p, 70) * 2)
        ' An empty database name falls back to BrisaTo here; SQL Server would use the login's
        ' default database instead.
        If dbName = "" Then dbName = "BrisaTo"
        Dim w As New TokenWriter
        w.EnvChange(1, dbName, "master")
        Dim env As New TokenWriter
        env.B(7) : env.B(5) : env.Bytes(Collation) : env.B(0)
        w.B(&HE3) : w.U16(env.Length) : w.Bytes(env.ToArray())
        w.EnvChange(2, "us_english", "")
        w.EnvChange(4, CStr(PacketSize), CStr(PacketSize))
        Dim ack As New TokenWriter
        ack.B(1) : ack.Bytes({&H74, 0, 0, 4}) : ack.BVarChar("SQL Server stand-in") : ack.Bytes({15, 0, 7, &HD0})
        w.B(&HAD) : w.U16(ack.Length) : w.Bytes(ack.ToArray())
        w.Done(&HFD, 0, 0, 0)
        Send(w)
    End Sub

    ' Batches and RPCs begin with ALL_HEADERS, whose first field is its own length.
    Private Shared Function SkipHeaders(p() As Byte) As Integer
        Return BitConverter.ToInt32(p, 0)
    End Function

    Private Sub Batch(p() As Byte)
        Dim start = SkipHeaders(p)
        Dim sql = Encoding.Unicode.GetString(p, start, p.Length - start)
        Dim w As New TokenWriter
        Dim results As New List(Of StatementResult)
        Dim failure As SqlError = Nothing
        Try
            Engine.RunBatch(sql, Vars, results)
        Catch ex As SqlError
            failure = ex
        Catch ex As Exception
            failure = New SqlError(50000, ex.Message)
        End Try
        For i = 0 To results.Count - 1
            WriteResult(w, results(i), &HFD, i < results.Count - 1 OrElse failure IsNot Nothing)
        Next
        If failure IsNot Nothing Then
            w.ErrorToken(failure)
            w.Done(&HFD, 2, 0, 0)
        ElseIf results.Count = 0 Then
            w.Done(&HFD, 0, 0, 0)
        End If
        Send(w)
    End Sub

    Private Sub Rpc(p() As Byte)
        Dim w As New TokenWriter
        Dim results As New List(Of StatementResult)
        Dim status = 0
        Dim failure As SqlError = Nothing
        Try
            Dim r As New PayloadReader(p, SkipHeaders(p))
            Dim nameLen = r.U16()
            Dim procName As String
            If nameLen = &HFFFF Then
                ' Only well-known procedure id 10 (sp_executesql) is recognised; SQL Server also
                ' accepts the other ids, such as sp_prepexec, which become "?" here.
                procName = If(r.U16() = 10, "sp_executesql", "?")
            Else
                procName = r.UnicodeChars(nameLen)
            End If
            ' The RPC option flags are read and ignored, unlike SQL Server, which honours them.
            r.U16()
            Dim names As New List(Of String), values As New List(Of Object)
            While r.Pos < p.Length AndAlso p(r.Pos) <> &H80 AndAlso p(r.Pos) <> &HFF
                Dim name = r.UnicodeChars(r.B())
                ' Parameter status flags are skipped, so output parameters never get a RETURNVALUE
                ' token back, as SQL Server would send.
                r.B()
                names.Add(name)
                values.Add(r.TypedValue())
            End While
            If procName.ToLowerInvariant() = "sp_executesql" Then
                Dim params As New Dictionary(Of String, Object)(Vars)
                ' The parameter definition string in values(1) is ignored; SQL Server parses it
                ' and rejects a mismatch between declared and passed parameters.
                For i = 2 To names.Count - 1
                    params(names(i).ToLowerInvariant()) = values(i)
                Next
                Engine.RunBatch(CStr(values(0)), params, results)
                Vars("@__identity") = params("@__identity")
            Else
                status = Engine.RunProcedure(procName, names, values, Vars, results)
            End If
        Catch ex As SqlError
            failure = ex
        Catch ex As Exception
            failure = New SqlError(50000, ex.Message)
        End Try
        For Each res In results
            WriteResult(w, res, &HFF, True)
        Next
        If failure IsNot Nothing Then
            w.ErrorToken(failure)
            w.Done(&HFE, 2, 0, 0)
        Else
            w.B(&H79) : w.I32(status)
            w.Done(&HFE, 0, 0, 0)
        End If
        Send(w)
    End Sub

    Private Sub WriteResult(w As TokenWriter, res As StatementResult, token As Integer, more As Boolean)
        Dim status = If(more, 1, 0)
        If res.Table IsNot Nothing Then
            w.Table(res.Table, Collation)
            w.Done(token, status Or &H10, &HC1, res.Table.Rows.Count)
        ElseIf res.Count >= 0 Then
            w.Done(token, status Or &H10, res.Command, res.Count)
        Else
            w.Done(token, status, res.Command, 0)
        End If
    End Sub
End Class

' Builds a stream of TDS tokens.
Class TokenWriter
    Private ReadOnly Buffer As New IO.MemoryStream

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(Buffer.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return Buffer.ToArray()
    End Function

    Public Sub B(v As Integer)
        Buffer.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub

    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub Bytes(data() As Byte)
        Buffer.Write(data, 0, data.Length)
    End Sub

    Public Sub BVarChar(s As String)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        B(&HE3) : U16(3 + 2 * (newValue.Length + oldValue.Length))
        B(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    Public Sub Done(token As Integer, status As Integer, command As Integer, count As Long)
        B(token) : U16(status) : U16(command) : I64(count)
    End Sub

    Public Sub ErrorToken(e As SqlError)
        Dim msg = If(e.Message.Length > 2000, e.Message.Substring(0, 2000), e.Message)
        Dim body As New TokenWriter
        body.I32(e.Number) : body.B(1) : body.B(16)
        body.U16(msg.Length) : body.Bytes(Encoding.Unicode.GetBytes(msg))
        body.BVarChar("") : body.BVarChar("") : body.I32(1)
        B(&HAA) : U16(body.Length) : Bytes(body.ToArray())
    End Sub

    Public Sub Table(t As ResultTable, collation() As Byte)
        B(&H81) : U16(t.Columns.Count)
        For Each c In t.Columns
            I32(0) : U16(1)
            Select Case c.Kind
                Case ColumnKind.Bit : B(&H68) : B(1)
                Case ColumnKind.Int : B(&H26) : B(4)
                Case ColumnKind.BigInt : B(&H26) : B(8)
                Case ColumnKind.Float : B(&H6D) : B(8)
                Case ColumnKind.DateTime : B(&H6F) : B(8)
                Case ColumnKind.Guid : B(&H24) : B(16)
                Case ColumnKind.Binary : B(&HA5) : U16(&HFFFF)
                Case Else : B(&HE7) : U16(If(c.Max, &HFFFF, 8000)) : Bytes(collation)
            End Select
            BVarChar(c.Name)
        Next
        For Each row In t.Rows
            B(&HD1)
            For i = 0 To t.Columns.Count - 1
                Value(t.Columns(i), row(i))
            Next
        Next
    End Sub

    Private Sub Value(c As ResultColumn, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case ColumnKind.Bit, ColumnKind.Int, ColumnKind.BigInt, ColumnKind.Float, ColumnKind.DateTime, ColumnKind.Guid
                If isNull Then B(0) : Return
                Select Case c.Kind
                    Case ColumnKind.Bit : B(1) : B(If(CBool(v), 1, 0))
                    Case ColumnKind.Int : B(4) : I32(CInt(v))
                    Case ColumnKind.BigInt : B(8) : I64(CLng(v))
                    Case ColumnKind.Float : B(8) : Bytes(BitConverter.GetBytes(CDbl(v)))
                    Case ColumnKind.Guid : B(16) : Bytes(CType(v, Guid).ToByteArray())
                    Case ColumnKind.DateTime
                        Dim d As DateTime = v
                        B(8) : I32((d.Date - New DateTime(1900, 1, 1)).Days)
                        I32(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                End Select
            Case Else
                Dim data() As Byte = Nothing
                If Not isNull Then data = If(c.Kind = ColumnKind.Binary, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                If c.Max OrElse c.Kind = ColumnKind.Binary Then
                    If isNull Then I64(-1) : Return
                    I64(data.Length)
                    If data.Length > 0 Then I32(data.Length) : Bytes(data)
                    I32(0)
                Else
                    If isNull Then U16(&HFFFF) : Return
                    U16(data.Length) : Bytes(data)
                End If
        End Select
    End Sub
End Class

' Reads the parts of a client message.
Class PayloadReader
    Private ReadOnly Data() As Byte
    Public Pos As Integer

    Public Sub New(data() As Byte, pos As Integer)
        Me.Data = data
        Me.Pos = pos
    End Sub

    Public Function B() As Integer
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function

    Public Function Take(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(Data, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Public Function UnicodeChars(n As Integer) As String
        Return Encoding.Unicode.GetString(Take(n * 2))
    End Function

    ' A parameter's TYPE_INFO followed by its value, as a .NET value (DBNull for NULL).
    Public Function TypedValue() As Object
        Dim type = B()
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H24, &H6E, &H3B, &H3A ' INTN BITN FLTN DATETIMN GUID MONEYN
                B()
                Dim n = B()
                If n = 0 Then Return DBNull.Value
                Dim v = Take(n)
                Select Case type
                    Case &H26
                        Select Case n
                            Case 1 : Return CLng(v(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(v, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(v, 0))
                            Case Else : Return BitConverter.ToInt64(v, 0)
                        End Select
                    Case &H68 : Return CLng(v(0))
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(v, 0)), BitConverter.ToDouble(v, 0))
                    Case &H24 : Return New Guid(v).ToString().ToUpperInvariant()
                    Case &H6F
                        If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) / 0.3))
                    Case Else
                        Dim money = If(n = 4, CLng(BitConverter.ToInt32(v, 0)), (CLng(BitConverter.ToInt32(v, 0)) << 32) Or BitConverter.ToUInt32(v, 4))
                        ' MONEY values also become Double here, unlike SQL Server's exact
                        ' fixed-point money.
                        Return money / 10000.0
                End Select
            Case &H6A, &H6C ' DECIMALN NUMERICN
                B()
                B()
                Dim scale = B()
                Dim n = B()
                If n = 0 Then Return DBNull.Value
                Dim v = Take(n)
                Dim m As Decimal = 0
                For i = n - 1 To 1 Step -1
                    m = m * 256 + v(i)
                Next
                ' DECIMAL and NUMERIC values become Double here and may lose digits that SQL
                ' Server keeps exactly.
                Return CDbl(If(v(0) = 0, -m, m) / CDec(Math.Pow(10, scale)))
            Case &H30, &H34, &H38, &H7F, &H32 ' fixed-length integers and bit
                Select Case type
                    Case &H30, &H32 : Return CLng(B())
                    Case &H34 : Return CLng(BitConverter.ToInt16(Take(2), 0))
                    Case &H38 : Return CLng(I32())
                    Case Else : Return BitConverter.ToInt64(Take(8), 0)
                End Select
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD ' (n)varchar, (n)char, varbinary, binary
                Dim max = U16()
                Dim text = type <> &HA5 AndAlso type <> &HAD
                If text Then Take(5)
                Dim v() As Byte
                If max = &HFFFF Then
                    Dim total = BitConverter.ToInt64(Take(8), 0)
                    If total = -1 Then Return DBNull.Value
                    Dim ms As New IO.MemoryStream
                    Do
                        Dim n = I32()
                        If n = 0 Then Exit Do
                        ms.Write(Take(n), 0, n)
                    Loop
                    v = ms.ToArray()
                Else
                    Dim n = U16()
                    If n = &HFFFF Then Return DBNull.Value
                    v = Take(n)
                End If
                Return Decode(type, v)
            Case &H63, &H23, &H22 ' ntext, text, image
                I32()
                If type <> &H22 Then Take(5)
                Dim n = I32()
                If n = -1 Then Return DBNull.Value
                Return Decode(type, Take(n))
            Case Else
                ' Types outside this list, such as date or datetime2, which SQL Server accepts,
                ' fail here with error 8016.
                Throw New SqlError(8016, "The stand-in cannot read a parameter of TDS type 0x" & type.ToString("X2") & ".")
        End Select
    End Function

    Private Shared Function Decode(type As Integer, v() As Byte) As Object
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(v)
            Case &HA7, &HAF, &H23 : Return Encoding.Latin1.GetString(v)
            Case Else : Return v
        End Select
    End Function
End Class
