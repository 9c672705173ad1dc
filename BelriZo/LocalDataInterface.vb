' Wraps a Commands object built from the connString app setting. Each helper passes a ReturnType
' to ExecuteQuery, then casts or tests what comes back. Each helper has two forms: plain command
' text, or text with a CommandType and Pair parameters passed through unchanged. Close goes to the
' same Commands object, so call it only after the calls that use it.
Imports System.Data
Imports System.Configuration

Public Class LocalDataInterface
    Dim mConn As String
    Public DalCommands As Commands

    Public Sub New()
        mConn = ConfigurationManager.AppSettings.Item("connString")
        DalCommands = New Commands(mConn)
    End Sub

    Public Function GetTable(ByVal CommandText As String) As DataTable
        ' Only the first table of the returned DataSet is kept, and any further result sets are
        ' dropped.
        GetTable = CType(DalCommands.ExecuteQuery(ReturnType.DataSetType, CommandText), DataSet).Tables(0)
    End Function

    Public Function GetTable(ByVal CommandText As String, ByVal Commandtype As CommandType, ByVal ParamArray Params() As Pair) As DataTable
        GetTable = CType(DalCommands.ExecuteQuery(ReturnType.DataSetType, CommandText, Commandtype, Params), DataSet).Tables(0)
    End Function


    Public Function GetValue(ByVal CommandText As String) As Object
        Return DalCommands.ExecuteQuery(ReturnType.DataScalarType, CommandText)
    End Function

    Public Function GetValue(ByVal CommandText As String, ByVal Commandtype As CommandType, ByVal ParamArray Params() As Pair) As Object
        Return DalCommands.ExecuteQuery(ReturnType.DataScalarType, CommandText, Commandtype, Params)
    End Function

    Public Function GetReader(ByVal CommandText As String) As SqlClient.SqlDataReader
        GetReader = DalCommands.ExecuteQuery(ReturnType.DataReaderType, CommandText)
    End Function

    Public Function GetReader(ByVal CommandText As String, ByVal Commandtype As CommandType, ByVal ParamArray Params() As Pair) As SqlClient.SqlDataReader
        GetReader = DalCommands.ExecuteQuery(ReturnType.DataReaderType, CommandText, Commandtype, Params)
    End Function

    ''' <summary>
    ''' CommandText must be a query that is valid inside EXISTS(...). The wrapper selects 1 only
    ''' when that query yields a row, and the result is True only when the scalar equals 1.
    ''' </summary>
    Public Function Exists(ByVal CommandText As String) As Boolean
        Return DalCommands.ExecuteQuery(ReturnType.DataScalarType, "select 1 where Exists(" & CommandText & ")") = 1
    End Function

    Public Function Exists(ByVal CommandText As String, ByVal Commandtype As CommandType, ByVal ParamArray Params() As Pair) As Boolean
        Return DalCommands.ExecuteQuery(ReturnType.DataScalarType, "select 1 where Exists(" & CommandText & ")", Commandtype, Params) = 1
    End Function

    Public Sub Close()
        DalCommands.Close()
    End Sub
End Class
