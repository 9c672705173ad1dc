''' <summary>
''' The data commands behind LocalDataInterface: BrisaTo.Conn.DataInterface over the web's own
''' Pair and ReturnType.
''' </summary>
Public Class Commands
    Inherits BrisaTo.Conn.DataInterface

    ''' <summary>
    ''' Passes the connection string straight to BrisaTo.Conn.DataInterface; this class keeps no
    ''' state of its own.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Overloads Function ExecuteQuery(ByVal ResultType As ReturnType, ByVal CommandText As String) As Object
        Return MyBase.ExecuteQuery(CType(ResultType, BrisaTo.Conn.ReturnType), CommandText)
    End Function

    Public Overloads Function ExecuteQuery(ByVal ResultType As ReturnType, ByVal CommandText As String, _
        ByVal Commandtype As CommandType, ByVal ParamArray Params() As Pair) As Object
        ' Calling with no Pair arguments gives an empty ParamArray, which reaches the base
        ' overload as an empty BrisaTo.Conn.Pair array.
        Return MyBase.ExecuteQuery(CType(ResultType, BrisaTo.Conn.ReturnType), CommandText, Commandtype, ConnPairs(Params))
    End Function

    Public Overloads Function ExecuteNonQuery(ByVal CommandText As String, _
        ByVal CommandType As CommandType, ByVal ParamArray Params() As Pair) As Integer
        Return MyBase.ExecuteNonQuery(CommandText, CommandType, ConnPairs(Params))
    End Function

    Public Overloads Function ExecuteNonQuery(ByVal CommandText As String, _
        ByVal CommandType As CommandType, ByVal Params As ArrayList) As Integer
        ' ToArray yields an Object array. ConnPairs then casts each element to Pair, so a list
        ' holding any other type throws InvalidCastException.
        Return MyBase.ExecuteNonQuery(CommandText, CommandType, ConnPairs(Params.ToArray()))
    End Function

    ''' <summary>
    ''' Copies each local Pair, in order, into a new BrisaTo.Conn.Pair with the same First and
    ''' Second values. Empty input gives an empty array.
    ''' </summary>
    Private Shared Function ConnPairs(ByVal Params As IEnumerable) As BrisaTo.Conn.Pair()
        Dim list As New List(Of BrisaTo.Conn.Pair)
        For Each p As Pair In Params
            list.Add(New BrisaTo.Conn.Pair(p.First, p.Second))
        Next
        Return list.ToArray()
    End Function
End Class
