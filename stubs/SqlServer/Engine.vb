' The T-SQL side of the SQL Server stand-in: it runs batches, stored procedures and the scalar
' function of db/BrisaTo.sql on SQLite, translating the dialect this project uses.
Imports System.Globalization
Imports System.Text.RegularExpressions

Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Enum ColumnKind
    Text
    Bit
    Int
    BigInt
    Float
    DateTime
    Guid
    Binary
End Enum

Class ResultColumn
    Public Name As String
    Public Kind As ColumnKind
    Public Max As Boolean
End Class

Class ResultTable
    Public ReadOnly Columns As New List(Of ResultColumn)
    Public ReadOnly Rows As New List(Of Object())
End Class

Class StatementResult
    Public Table As ResultTable
    Public Count As Long = -1
    Public Command As Integer
End Class

Enum TokenKind
    Word
    Quoted
    Str
    Num
    Var
    Sym
End Enum

Class Token
    Public Kind As TokenKind
    Public Text As String

    Public Sub New(kind As TokenKind, text As String)
        Me.Kind = kind
        Me.Text = text
    End Sub

    Public Function IsWord(ParamArray words() As String) As Boolean
        Return Kind = TokenKind.Word AndAlso words.Any(Function(w) String.Equals(w, Text, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function IsSym(s As String) As Boolean
        Return Kind = TokenKind.Sym AndAlso Text = s
    End Function

    Public Overrides Function ToString() As String
        Select Case Kind
            Case TokenKind.Quoted : Return """" & Text.Replace("""", """""") & """"
            Case TokenKind.Str : Return "'" & Text.Replace("'", "''") & "'"
            Case Else : Return Text
        End Select
    End Function
End Class

Class Context
    Public NoCount As Boolean
    Public Returned As Boolean
    Public Status As Integer
End Class

Class Procedure
    Public ReadOnly Params As New List(Of KeyValuePair(Of String, List(Of Token)))
    Public Body As List(Of List(Of Token))
End Class

Class SqlFunction
    Public ReadOnly Params As New List(Of String)
    Public Body As List(Of Token)
End Class

Class Engine
    Private ReadOnly Conn As SqliteConnection
    Private ReadOnly Procedures As New Dictionary(Of String, Procedure)
    Private ReadOnly Functions As New Dictionary(Of String, SqlFunction)
    Private Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private Const NowSql As String = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
    Private Shared ReadOnly TextTypes() As String = {"nvarchar", "varchar", "nchar", "char", "ntext", "text", "sysname", "uniqueidentifier"}

    Public Sub New(dbPath As String, schemaPath As String)
        Dim fresh = Not IO.File.Exists(dbPath)
        Dim folder = IO.Path.GetDirectoryName(IO.Path.GetFullPath(dbPath))
        IO.Directory.CreateDirectory(folder)
        Conn = New SqliteConnection("Data Source=" & dbPath)
        Conn.Open()
        Conn.CreateFunction("tsql_left", Function(s As Object, n As Object) If(IsNull(s) OrElse IsNull(n), DBNull.Value, CObj(Left(CStr(s), Math.Max(0, CInt(n))))), True)
        Conn.CreateFunction("tsql_right", Function(s As Object, n As Object) If(IsNull(s) OrElse IsNull(n), DBNull.Value, CObj(Right(CStr(s), Math.Max(0, CInt(n))))), True)
        Conn.CreateFunction("charindex", Function(f As Object, s As Object) If(IsNull(s) OrElse IsNull(f), DBNull.Value, CObj(CLng(CStr(s).IndexOf(CStr(f), StringComparison.OrdinalIgnoreCase) + 1))), True)
        Conn.CreateFunction("dateadd", Function(u As Object, n As Object, d As Object) DateAdd(u, n, d))
        Conn.CreateFunction("datediff", Function(u As Object, a As Object, b As Object) DateDiff(u, a, b))
        Conn.CreateFunction("newid", Function() Guid.NewGuid().ToString().ToUpperInvariant())
        Dim batches = Regex.Split(IO.File.ReadAllText(schemaPath), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        If fresh Then Raw("BEGIN")
        For Each b In batches
            Dim tokens = Lex(b)
            If tokens.Count = 0 Then Continue For
            If tokens(0).IsWord("create") AndAlso tokens(1).IsWord("proc", "procedure", "function") Then
                Define(tokens)
            ElseIf fresh Then
                RunBatch(b, New Dictionary(Of String, Object), New List(Of StatementResult))
            End If
        Next
        If fresh Then Raw("COMMIT")
    End Sub

    Private Sub Raw(sql As String)
        Using cmd As New SqliteCommand(sql, Conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ' ---- lexing ----
    Public Shared Function Lex(sql As String) As List(Of Token)
        Dim r As New List(Of Token)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim nx = If(i + 1 < sql.Length, sql(i + 1), ControlChars.NullChar)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso nx = "-"c Then
                While i < sql.Length AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
            ElseIf c = "/"c AndAlso nx = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                If c <> "'"c Then i += 1
                r.Add(New Token(TokenKind.Str, ReadQuoted(sql, i, "'"c)))
            ElseIf c = "["c Then
                r.Add(New Token(TokenKind.Quoted, ReadQuoted(sql, i, "]"c)))
            ElseIf c = """"c Then
                r.Add(New Token(TokenKind.Quoted, ReadQuoted(sql, i, """"c)))
            ElseIf c = "@"c OrElse Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim s = i
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".IndexOf(sql(i)) >= 0 OrElse
                      (sql(i) = "."c AndAlso Char.IsDigit(c) AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))))
                    i += 1
                End While
                Dim w = sql.Substring(s, i - s)
                r.Add(New Token(If(c = "@"c, TokenKind.Var, If(Char.IsDigit(c), TokenKind.Num, TokenKind.Word)), If(c = "@"c, w.ToLowerInvariant(), w)))
            Else
                Dim two = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                If {"<>", "!=", "<=", ">=", "||"}.Contains(two) Then
                    r.Add(New Token(TokenKind.Sym, two))
                    i += 2
                Else
                    r.Add(New Token(TokenKind.Sym, c.ToString()))
                    i += 1
                End If
            End If
        End While
        Return r
    End Function

    Private Shared Function ReadQuoted(sql As String, ByRef i As Integer, close As Char) As String
        Dim sb As New StringBuilder
        i += 1
        While i < sql.Length
            If sql(i) = close Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                    sb.Append(close)
                    i += 2
                    Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i))
            i += 1
        End While
        Throw New SqlError(105, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
    End Function

    ' Splits a batch into statements: at ';' and where a new statement begins without one.
    Public Shared Function Split(tokens As List(Of Token)) As List(Of List(Of Token))
        Dim r As New List(Of List(Of Token))
        Dim cur As New List(Of Token)
        Dim depth = 0
        For Each t In tokens
            If t.IsSym("(") Then depth += 1
            If t.IsSym(")") Then depth -= 1
            If depth = 0 AndAlso cur.Count > 0 AndAlso Not (cur(0).IsWord("create") AndAlso cur.Count > 1 AndAlso cur(1).IsWord("proc", "procedure", "function")) Then
                Dim starts = t.IsWord("create", "insert", "delete", "declare", "return", "update")
                If t.IsWord("select") Then
                    starts = Not cur.Last().IsWord("union", "all", "except", "intersect") AndAlso
                        Not (cur(0).IsWord("insert") AndAlso Not cur.Any(Function(x) x.IsWord("values", "select")))
                ElseIf t.IsWord("set") Then
                    starts = Not cur(0).IsWord("update")
                End If
                If t.IsSym(";") OrElse starts Then
                    r.Add(cur)
                    cur = New List(Of Token)
                End If
            End If
            If Not (t.IsSym(";") AndAlso depth = 0) Then cur.Add(t)
        Next
        If cur.Count > 0 Then r.Add(cur)
        Return r
    End Function

    Private Shared Function SplitCommas(tokens As List(Of Token)) As List(Of List(Of Token))
        Dim r As New List(Of List(Of Token)) From {New List(Of Token)}
        Dim depth = 0
        For Each t In tokens
            If t.IsSym("(") Then depth += 1
            If t.IsSym(")") Then depth -= 1
            If depth = 0 AndAlso t.IsSym(",") Then
                r.Add(New List(Of Token))
            Else
                r.Last().Add(t)
            End If
        Next
        Return r
    End Function

    Private Shared Function CloseParen(t As List(Of Token), open As Integer) As Integer
        Dim depth = 0
        For j = open To t.Count - 1
            If t(j).IsSym("(") Then depth += 1
            If t(j).IsSym(")") Then depth -= 1
            If depth = 0 Then Return j
        Next
        Throw New SqlError(102, "Incorrect syntax: missing ')'.")
    End Function

    ' A name such as [dbo].[x], dbo.x or x; i moves past it.
    Private Shared Function ReadName(t As List(Of Token), ByRef i As Integer) As String
        Dim name = t(i).Text
        While i + 2 < t.Count AndAlso t(i + 1).IsSym(".")
            i += 2
            name = t(i).Text
        End While
        i += 1
        Return name.ToLowerInvariant()
    End Function

    ' ---- definitions ----
    Private Sub Define(t As List(Of Token))
        Dim i = 2
        Dim name = ReadName(t, i)
        Dim bodyStart = t.FindIndex(i, Function(x) x.IsWord("as"))
        If t(1).IsWord("function") Then
            Dim f As New SqlFunction
            For Each p In SplitCommas(t.GetRange(i + 1, CloseParen(t, i) - i - 1))
                If p.Count > 0 Then f.Params.Add(p(0).Text)
            Next
            Dim ret = t.FindIndex(bodyStart, Function(x) x.IsWord("return"))
            f.Body = t.Skip(ret + 1).TakeWhile(Function(x) Not x.IsWord("end") AndAlso Not x.IsSym(";")).ToList()
            Functions(name) = f
        Else
            Dim p As New Procedure
            Dim head = t.GetRange(i, bodyStart - i)
            If head.Count > 0 AndAlso head(0).IsSym("(") Then head = head.GetRange(1, head.Count - 2)
            For Each part In SplitCommas(head)
                If part.Count = 0 Then Continue For
                Dim eq = part.FindIndex(Function(x) x.IsSym("="))
                p.Params.Add(New KeyValuePair(Of String, List(Of Token))(part(0).Text,
                    If(eq < 0, Nothing, part.Skip(eq + 1).TakeWhile(Function(x) Not x.IsWord("output", "out")).ToList())))
            Next
            Dim body = t.Skip(bodyStart + 1).ToList()
            While body.Count > 0 AndAlso body.Last().IsSym(";") : body.RemoveAt(body.Count - 1) : End While
            If body.Count > 1 AndAlso body(0).IsWord("begin") AndAlso body.Last().IsWord("end") Then body = body.GetRange(1, body.Count - 2)
            p.Body = Split(body)
            Procedures(name) = p
        End If
    End Sub

    Private Sub CreateTable(t As List(Of Token))
        Dim i = 2
        Dim name = ReadName(t, i)
        Dim cols As New List(Of String)
        For Each c In SplitCommas(t.GetRange(i + 1, CloseParen(t, i) - i - 1))
            Dim col = c(0).Text
            If c(1).IsWord("as") Then
                cols.Add("""" & col & """ nvarchar(256) COLLATE NOCASE GENERATED ALWAYS AS (" & Translate(c.Skip(2).ToList(), Nothing, Nothing) & ") VIRTUAL")
                Continue For
            End If
            Dim type = c(1).Text.ToLowerInvariant()
            Dim j = 2
            If j < c.Count AndAlso c(j).IsSym("(") Then
                Dim e = CloseParen(c, j)
                type &= String.Concat(c.GetRange(j, e - j + 1).Select(Function(x) x.Text))
                j = e + 1
            End If
            Dim rest = c.Skip(j).ToList()
            If rest.Any(Function(x) x.IsWord("identity")) Then
                cols.Add("""" & col & """ INTEGER PRIMARY KEY AUTOINCREMENT")
                Continue For
            End If
            Dim sb As New StringBuilder("""" & col & """ " & type)
            If TextTypes.Contains(Regex.Replace(type, "\(.*", "")) Then sb.Append(" COLLATE NOCASE")
            If rest.Any(Function(x) x.IsWord("primary")) Then sb.Append(" PRIMARY KEY")
            If rest.Any(Function(x) x.IsWord("not")) Then sb.Append(" NOT NULL")
            Dim d = rest.FindIndex(Function(x) x.IsWord("default"))
            If d >= 0 Then
                Dim e = If(rest(d + 1).IsSym("("), CloseParen(rest, d + 1), d + 1)
                sb.Append(" DEFAULT (" & Translate(rest.GetRange(d + 1, e - d), Nothing, Nothing) & ")")
            End If
            cols.Add(sb.ToString())
        Next
        Raw("CREATE TABLE """ & name & """ (" & String.Join(", ", cols) & ")")
    End Sub

    ' ---- running ----
    Public Sub RunBatch(sql As String, vars As Dictionary(Of String, Object), results As List(Of StatementResult))
        SyncLock Conn
            If Not vars.ContainsKey("@__identity") Then vars("@__identity") = DBNull.Value
            Dim ctx As New Context
            For Each s In Split(Lex(sql))
                Exec(s, vars, results, ctx)
                If ctx.Returned Then Exit For
            Next
        End SyncLock
    End Sub

    Public Function RunProcedure(name As String, names As List(Of String), values As List(Of Object),
                                 session As Dictionary(Of String, Object), results As List(Of StatementResult)) As Integer
        SyncLock Conn
            Dim i = 0
            name = ReadName(Lex(name), i)
            If Not Procedures.ContainsKey(name) Then Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
            Dim p = Procedures(name)
            Dim vars As New Dictionary(Of String, Object) From {{"@__identity", If(session.ContainsKey("@__identity"), session("@__identity"), DBNull.Value)}}
            For j = 0 To p.Params.Count - 1
                Dim pn = p.Params(j).Key
                Dim k = names.FindIndex(Function(n) String.Equals(n, pn, StringComparison.OrdinalIgnoreCase))
                If k < 0 AndAlso j < names.Count AndAlso names(j) = "" Then k = j
                If k >= 0 Then
                    vars(pn) = values(k)
                ElseIf p.Params(j).Value IsNot Nothing Then
                    vars(pn) = Scalar(p.Params(j).Value, vars)
                Else
                    Throw New SqlError(201, "Procedure or function '" & name & "' expects parameter '" & pn & "', which was not supplied.")
                End If
            Next
            Dim ctx As New Context
            For Each s In p.Body
                Exec(s, vars, results, ctx)
                If ctx.Returned Then Exit For
            Next
            session("@__identity") = vars("@__identity")
            Return ctx.Status
        End SyncLock
    End Function

    Private Sub Exec(s As List(Of Token), vars As Dictionary(Of String, Object), results As List(Of StatementResult), ctx As Context)
        If s.Count = 0 Then Return
        Dim first = s(0)
        If first.IsWord("set") Then
            If s(1).Kind = TokenKind.Var Then
                vars(s(1).Text) = Scalar(s.Skip(3).ToList(), vars)
            ElseIf s(1).IsWord("nocount") Then
                ctx.NoCount = s(2).IsWord("on")
            End If
        ElseIf first.IsWord("declare") Then
            For Each part In SplitCommas(s.Skip(1).ToList())
                Dim eq = part.FindIndex(Function(x) x.IsSym("="))
                vars(part(0).Text) = If(eq < 0, DBNull.Value, Scalar(part.Skip(eq + 1).ToList(), vars))
            Next
        ElseIf first.IsWord("return") Then
            ctx.Status = If(s.Count > 1, CInt(Scalar(s.Skip(1).ToList(), vars)), 0)
            ctx.Returned = True
        ElseIf first.IsWord("create") AndAlso s(1).IsWord("table") Then
            CreateTable(s)
        ElseIf first.IsWord("create") Then
            Define(s)
        Else
            Dim assign = first.IsWord("select") AndAlso s.Count > 2 AndAlso s(1).Kind = TokenKind.Var AndAlso s(2).IsSym("=")
            If assign Then
                Dim targets As New List(Of String)
                Dim from = s.FindIndex(Function(x) x.IsWord("from"))
                Dim q As New List(Of Token) From {first}
                For Each item In SplitCommas(s.GetRange(1, If(from < 0, s.Count, from) - 1))
                    If q.Count > 1 Then q.Add(New Token(TokenKind.Sym, ","))
                    targets.Add(item(0).Text)
                    q.AddRange(item.Skip(2))
                Next
                If from >= 0 Then q.AddRange(s.Skip(from))
                Dim t = Query(q, vars, False)
                If t.Rows.Count > 0 Then
                    For k = 0 To targets.Count - 1
                        vars(targets(k)) = t.Rows.Last()(k)
                    Next
                End If
                Return
            End If
            Dim cmd = If(first.IsWord("insert"), &HC3, If(first.IsWord("delete"), &HC4, If(first.IsWord("update"), &HC5, &HC1)))
            Dim count As Integer
            Dim table = Query(s, vars, True, count)
            If table IsNot Nothing Then
                results.Add(New StatementResult With {.Table = table, .Command = &HC1})
            Else
                If cmd = &HC3 AndAlso count > 0 Then vars("@__identity") = Scalar(Lex("last_insert_rowid()"), vars)
                results.Add(New StatementResult With {.Count = If(ctx.NoCount, -1, count), .Command = cmd})
            End If
        End If
    End Sub

    Private Function Scalar(expr As List(Of Token), vars As Dictionary(Of String, Object)) As Object
        Dim q As New List(Of Token) From {New Token(TokenKind.Word, "SELECT")}
        q.AddRange(expr)
        Dim t = Query(q, vars, False)
        Return If(t.Rows.Count > 0, t.Rows(0)(0), DBNull.Value)
    End Function

    ' Runs one statement; returns its rows (typed for the client when typed is set), or Nothing with the
    ' number of rows changed.
    Private Function Query(s As List(Of Token), vars As Dictionary(Of String, Object), typed As Boolean, Optional ByRef count As Integer = 0) As ResultTable
        Dim used As New HashSet(Of String)
        Dim sql = Translate(s, vars, used)
        Using cmd As New SqliteCommand(sql, Conn)
            For Each v In used
                If Not vars.ContainsKey(v) Then Throw New SqlError(137, "Must declare the scalar variable """ & v & """.")
                cmd.Parameters.AddWithValue(v, Bindable(vars(v)))
            Next
            Try
                Using r = cmd.ExecuteReader()
                    If r.FieldCount = 0 Then
                        count = r.RecordsAffected
                        Return Nothing
                    End If
                    Return ReadTable(r, typed, Aliases(s))
                End Using
            Catch ex As SqliteException
                Console.Error.WriteLine(ex.Message & ": " & sql)
                Dim n = If(ex.Message.Contains("UNIQUE"), 2627, If(ex.Message.Contains("NOT NULL"), 515, 50000))
                Throw New SqlError(n, ex.Message)
            End Try
        End Using
    End Function

    Private Shared Function Bindable(v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        If TypeOf v Is DateTime Then Return CDate(v).ToString(DateFormat, CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is String Then Return DateText(CStr(v))
        Return v
    End Function

    ' A text that is a date in one of the forms the code writes becomes the stored form.
    Private Shared Function DateText(s As String) As String
        Dim d As DateTime
        If Regex.IsMatch(s, "^(\d{4}[-/.]\d{1,2}[-/.]\d{1,2}|\d{1,2}[-/.]\d{1,2}[-/.]\d{4})( \d{1,2}:\d{2}(:\d{2}(\.\d+)?)?( ?[AaPp][Mm])?)?$") AndAlso
            DateTime.TryParse(s, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, d) Then Return d.ToString(DateFormat, CultureInfo.InvariantCulture)
        Return s
    End Function

    ' Names the statement gives its columns: the name after AS, or a bracketed name right after another.
    Private Shared Function Aliases(s As List(Of Token)) As HashSet(Of String)
        Dim r As New HashSet(Of String)
        For i = 1 To s.Count - 1
            If s(i - 1).IsWord("as") OrElse (s(i).Kind = TokenKind.Quoted AndAlso s(i - 1).Kind = TokenKind.Quoted) Then r.Add(s(i).Text)
        Next
        Return r
    End Function

    Private Shared Function ReadTable(r As SqliteDataReader, typed As Boolean, aliases As HashSet(Of String)) As ResultTable
        Dim t As New ResultTable
        Dim decl(r.FieldCount - 1) As String
        While r.Read()
            Dim row(r.FieldCount - 1) As Object
            For i = 0 To r.FieldCount - 1
                row(i) = r.GetValue(i)
                If t.Rows.Count = 0 Then decl(i) = r.GetDataTypeName(i).ToLowerInvariant()
            Next
            t.Rows.Add(row)
        End While
        If Not typed Then Return t
        For i = 0 To r.FieldCount - 1
            Dim c As New ResultColumn With {.Name = r.GetName(i)}
            If c.Name.IndexOfAny({"("c, " "c}) >= 0 AndAlso Not aliases.Contains(c.Name) Then c.Name = ""
            If decl(i) Is Nothing Then
                Try
                    decl(i) = r.GetDataTypeName(i).ToLowerInvariant()
                Catch ex As Exception
                    decl(i) = ""
                End Try
            End If
            Dim baseType = Regex.Replace(decl(i), "\(.*", "")
            Dim values = t.Rows.Select(Function(x) x(i)).Where(Function(x) Not IsNull(x)).ToList()
            Select Case baseType
                Case "bit" : c.Kind = ColumnKind.Bit
                Case "int", "smallint", "tinyint", "integer"
                    c.Kind = If(values.All(Function(x) TypeOf x IsNot Long OrElse (CLng(x) >= Integer.MinValue AndAlso CLng(x) <= Integer.MaxValue)), ColumnKind.Int, ColumnKind.BigInt)
                Case "bigint" : c.Kind = ColumnKind.BigInt
                Case "float", "real", "decimal", "numeric", "money", "smallmoney" : c.Kind = ColumnKind.Float
                Case "datetime", "smalldatetime", "date", "datetime2" : c.Kind = ColumnKind.DateTime
                Case "uniqueidentifier" : c.Kind = ColumnKind.Guid
                Case "image", "varbinary", "binary" : c.Kind = ColumnKind.Binary
                Case "nvarchar", "varchar", "nchar", "char", "ntext", "sysname"
                    c.Kind = ColumnKind.Text
                Case Else
                    If values.Count > 0 AndAlso values.All(Function(x) TypeOf x Is Long) Then
                        c.Kind = If(values.All(Function(x) CLng(x) >= Integer.MinValue AndAlso CLng(x) <= Integer.MaxValue), ColumnKind.Int, ColumnKind.BigInt)
                    ElseIf values.Count > 0 AndAlso values.All(Function(x) TypeOf x Is Long OrElse TypeOf x Is Double) Then
                        c.Kind = ColumnKind.Float
                    ElseIf values.Count > 0 AndAlso values.All(Function(x) TypeOf x Is Byte()) Then
                        c.Kind = ColumnKind.Binary
                    ElseIf values.Count > 0 AndAlso values.All(Function(x) Regex.IsMatch(x.ToString(), "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$")) Then
                        c.Kind = ColumnKind.DateTime
                    Else
                        c.Kind = ColumnKind.Text
                    End If
            End Select
            For Each row In t.Rows
                row(i) = Convert(row(i), c.Kind)
            Next
            c.Max = decl(i).Contains("max") OrElse baseType = "ntext" OrElse
                t.Rows.Any(Function(x) TypeOf x(i) Is String AndAlso CStr(x(i)).Length > 4000)
            t.Columns.Add(c)
        Next
        Return t
    End Function

    Private Shared Function Convert(v As Object, kind As ColumnKind) As Object
        If IsNull(v) Then Return DBNull.Value
        Dim inv = CultureInfo.InvariantCulture
        Try
            Select Case kind
                Case ColumnKind.Bit
                    If TypeOf v Is String Then Return CStr(v).Trim().ToLowerInvariant() = "true" OrElse CStr(v).Trim() = "1"
                    Return System.Convert.ToDouble(v) <> 0
                Case ColumnKind.Int : Return System.Convert.ToInt32(v, inv)
                Case ColumnKind.BigInt : Return System.Convert.ToInt64(v, inv)
                Case ColumnKind.Float : Return System.Convert.ToDouble(v, inv)
                Case ColumnKind.DateTime
                    Dim d As DateTime
                    If DateTime.TryParseExact(CStr(v), DateFormat, inv, DateTimeStyles.None, d) Then Return d
                    Return DateTime.Parse(DateText(CStr(v)), inv)
                Case ColumnKind.Guid : Return Guid.Parse(CStr(v))
                Case ColumnKind.Binary : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(System.Convert.ToString(v, inv)))
                Case Else : Return If(TypeOf v Is Byte(), Encoding.UTF8.GetString(CType(v, Byte())), System.Convert.ToString(v, inv))
            End Select
        Catch ex As FormatException
            Return DBNull.Value
        Catch ex As OverflowException
            Return DBNull.Value
        End Try
    End Function

    ' ---- translation to SQLite ----
    Private Function Translate(src As List(Of Token), vars As Dictionary(Of String, Object), used As HashSet(Of String)) As String
        Dim t As New List(Of Token)(src)
        Dim o As New List(Of Token)
        Dim limits As New Dictionary(Of Integer, String)
        Dim depth = 0
        Dim i = 0
        While i < t.Count
            Dim k = t(i)
            Dim nx = If(i + 1 < t.Count, t(i + 1), New Token(TokenKind.Sym, ""))
            If k.Kind <= TokenKind.Quoted AndAlso k.Text.ToLowerInvariant() = "dbo" AndAlso nx.IsSym(".") Then
                i += 2
                Continue While
            End If
            If k.Kind = TokenKind.Word AndAlso nx.IsSym("(") Then
                Dim name = k.Text.ToLowerInvariant()
                If Functions.ContainsKey(name) Then
                    Dim f = Functions(name)
                    Dim e = CloseParen(t, i + 1)
                    Dim args = SplitCommas(t.GetRange(i + 2, e - i - 2))
                    Dim body As New List(Of Token) From {New Token(TokenKind.Sym, "(")}
                    For Each b In f.Body
                        Dim p = f.Params.FindIndex(Function(x) String.Equals(x, b.Text, StringComparison.OrdinalIgnoreCase))
                        If b.Kind = TokenKind.Var AndAlso p >= 0 Then
                            body.Add(New Token(TokenKind.Sym, "("))
                            body.AddRange(args(p))
                            body.Add(New Token(TokenKind.Sym, ")"))
                        Else
                            body.Add(b)
                        End If
                    Next
                    body.Add(New Token(TokenKind.Sym, ")"))
                    t.RemoveRange(i, e - i + 1)
                    t.InsertRange(i, body)
                    Continue While
                End If
                Select Case name
                    Case "isnull" : k = New Token(TokenKind.Word, "ifnull")
                    Case "len" : k = New Token(TokenKind.Word, "length")
                    Case "left", "right" : k = New Token(TokenKind.Word, "tsql_" & name)
                    Case "getdate", "scope_identity"
                        o.Add(If(name = "getdate", New Token(TokenKind.Word, NowSql), New Token(TokenKind.Var, "@__identity")))
                        If o.Last().Kind = TokenKind.Var AndAlso used IsNot Nothing Then used.Add("@__identity")
                        i += 3
                        Continue While
                    Case "ident_current"
                        o.Add(New Token(TokenKind.Word, "(SELECT seq FROM sqlite_sequence WHERE name = " & t(i + 2).ToString() & ")"))
                        i += 4
                        Continue While
                    Case "dateadd", "datediff"
                        If t(i + 2).Kind = TokenKind.Word Then t(i + 2) = New Token(TokenKind.Str, t(i + 2).Text)
                End Select
            End If
            If k.Kind = TokenKind.Var Then
                If k.Text = "@@identity" Then k = New Token(TokenKind.Var, "@__identity")
                If used IsNot Nothing Then used.Add(k.Text)
            End If
            If k.IsWord("top") AndAlso o.Count > 0 AndAlso o.Last().IsWord("select", "distinct") Then
                If nx.IsSym("(") Then
                    limits(depth) = t(i + 2).ToString()
                    i += 4
                Else
                    limits(depth) = nx.ToString()
                    i += 2
                End If
                Continue While
            End If
            If k.IsSym("(") Then depth += 1
            If k.IsSym(")") Then
                If limits.ContainsKey(depth) Then
                    o.Add(New Token(TokenKind.Word, "LIMIT " & limits(depth)))
                    limits.Remove(depth)
                End If
                depth -= 1
            End If
            If k.IsWord("like") AndAlso nx.Kind = TokenKind.Str AndAlso nx.Text.Contains("[") Then
                Dim pattern = Regex.Replace(nx.Text.Replace("\", "\\"), "\[([%_\[ ])\]", "\$1")
                o.Add(k)
                o.Add(New Token(TokenKind.Str, pattern))
                o.Add(New Token(TokenKind.Word, "ESCAPE '\'"))
                i += 2
                Continue While
            End If
            If k.IsSym("+") AndAlso (IsText(If(o.Count > 0, o.Last(), Nothing), vars) OrElse IsText(nx, vars)) Then k = New Token(TokenKind.Sym, "||")
            If k.Kind = TokenKind.Str Then k = New Token(TokenKind.Str, DateText(k.Text))
            o.Add(k)
            i += 1
        End While
        If limits.ContainsKey(0) Then o.Add(New Token(TokenKind.Word, "LIMIT " & limits(0)))
        Return String.Join(" ", o)
    End Function

    Private Shared Function IsText(k As Token, vars As Dictionary(Of String, Object)) As Boolean
        If k Is Nothing Then Return False
        If k.Kind = TokenKind.Str Then Return True
        Return k.Kind = TokenKind.Var AndAlso vars IsNot Nothing AndAlso vars.ContainsKey(k.Text) AndAlso TypeOf vars(k.Text) Is String
    End Function

    ' ---- DateAdd / DateDiff ----
    Private Shared Function Unit(u As Object) As String
        Select Case CStr(u).ToLowerInvariant()
            Case "year", "yy", "yyyy" : Return "y"
            Case "month", "mm", "m" : Return "mo"
            Case "week", "wk", "ww" : Return "w"
            Case "hour", "hh" : Return "h"
            Case "minute", "mi", "n" : Return "mi"
            Case "second", "ss", "s" : Return "s"
            Case Else : Return "d"
        End Select
    End Function

    Private Shared Function ToDate(v As Object) As DateTime
        Dim d As DateTime
        If DateTime.TryParseExact(CStr(v), DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return DateTime.Parse(DateText(CStr(v)), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DateAdd(u As Object, n As Object, d As Object) As Object
        If IsNull(n) OrElse IsNull(d) Then Return DBNull.Value
        Dim x = ToDate(d)
        Dim k = CInt(n)
        Select Case Unit(u)
            Case "y" : x = x.AddYears(k)
            Case "mo" : x = x.AddMonths(k)
            Case "w" : x = x.AddDays(7 * k)
            Case "h" : x = x.AddHours(k)
            Case "mi" : x = x.AddMinutes(k)
            Case "s" : x = x.AddSeconds(k)
            Case Else : x = x.AddDays(k)
        End Select
        Return x.ToString(DateFormat, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DateDiff(u As Object, a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        Dim x = ToDate(a), y = ToDate(b)
        Select Case Unit(u)
            Case "y" : Return CLng(y.Year - x.Year)
            Case "mo" : Return CLng((y.Year - x.Year) * 12 + y.Month - x.Month)
            Case "w" : Return CLng((y.Date - x.Date).Days \ 7)
            Case "h" : Return CLng(Math.Floor((y - x.Date).TotalHours) - Math.Floor((x - x.Date).TotalHours))
            Case "mi" : Return CLng(Math.Floor((y - x.Date).TotalMinutes) - Math.Floor((x - x.Date).TotalMinutes))
            Case "s" : Return CLng(Math.Floor((y - x.Date).TotalSeconds) - Math.Floor((x - x.Date).TotalSeconds))
            Case Else : Return CLng((y.Date - x.Date).Days)
        End Select
    End Function
End Class
