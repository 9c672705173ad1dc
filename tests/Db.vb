<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The test copy's database (SITE_DB), for seeding rows a test needs.</summary>
Public Class Db
    Public Shared ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("SITE_DB"), "Data Source=127.0.0.1,11433;Initial Catalog=BrisaTo;User ID=sa;Password=sa")

    ''' <summary>Runs a statement whose @p0, @p1, ... are the given values; returns the first value it selects.</summary>
    Public Shared Function Run(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using c As New SqlClient.SqlConnection(ConnectionString), cmd As New SqlClient.SqlCommand(Sql, c)
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A new domain with the given password (and registration allowed or not); returns its name.</summary>
    Public Shared Function NewDomain(ByVal Password As String, Optional ByVal RegEnable As Boolean = False) As String
        Dim name As String = "d" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".test"
        Run("insert into tblDomain ([domain], pass, reg_enable) values (@p0, @p1, @p2)", name, BrisaTo.DES.Encrypt(Password, "CHANGEME", ""), RegEnable)
        Return name
    End Function

    ''' <summary>A new mailbox in a new domain; returns its address.</summary>
    Public Shared Function NewMailbox(ByVal Password As String) As String
        Dim domain As String = NewDomain("x")
        Run("insert into tblUser ([user], [domain], pass, [path]) values ('ann', @p0, @p1, '')", domain, BrisaTo.DES.Encrypt(Password, "CHANGEME", ""))
        Return "ann@" & domain
    End Function
End Class
