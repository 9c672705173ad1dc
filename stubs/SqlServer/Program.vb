' Stand-in for Microsoft SQL Server. It serves the BrisaTo database to System.Data.SqlClient over
' TDS 7.4 on 127.0.0.1 and keeps the data in a SQLite file, translating the T-SQL this project sends.
' Settings (arguments name=value): port (1433), db (data/BrisaTo.db), schema (db/BrisaTo.sql).
Module Program
    Sub Main(args As String())
        Dim settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"port", "1433"}, {"db", "data/BrisaTo.db"}, {"schema", "db/BrisaTo.sql"}}
        For Each a In args
            Dim i = a.IndexOf("="c)
            If i > 0 Then settings(a.Substring(0, i)) = a.Substring(i + 1)
        Next
        Dim engine As New Engine(settings("db"), settings("schema"))
        Dim listener As New TcpListener(Net.IPAddress.Loopback, CInt(settings("port")))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & settings("port") & ", data in " & settings("db"))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Call New TdsSession(client, engine).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub
End Module
