' Runs SQL text or stored procedures against a database through the Odbc, OleDb or SqlClient
' provider chosen by ConfigSettings, and returns a scalar, a data reader, a DataSet, an XML
' document or an affected-row count. Each public call first has CreateCommand store a new
' provider-specific command in mCommand, built from the command text and Pair name/value
' parameters. The private ExecuteQuery or ExecuteNonQuery then calls Connect, which stores a
' freshly opened connection in mConnection, attaches it to the command and runs it. Because
' mCommand and mConnection are overwritten by every call, calls on one DataInterface instance must
' not interleave.
#Region "ADO.NET Classes"

Public Class ConfigSettings
    Private mProvider As DataProviderType
    Private mConnString As String

    ''' <summary>
    ''' Leaves mProvider at DataProviderType's default value and mConnString Nothing until the
    ''' properties are set.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal Provider As DataProviderType, ByVal ConnString As String)
        mProvider = Provider
        mConnString = ConnString
    End Sub

    Public Property Provider() As DataProviderType
        Get
            Return mProvider
        End Get
        Set(ByVal Value As DataProviderType)
            mProvider = Value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return mConnString
        End Get
        Set(ByVal Value As String)
            mConnString = Value
        End Set
    End Property
End Class

''' <summary>
''' Connection and command are rebuilt per call from mConfig, so changing Config or ConnString takes
''' effect on the next call.
''' </summary>
Public Class DataInterface
    Private mConnection As System.Data.IDbConnection
    Private mCommand As System.Data.IDbCommand
    Private mConfig As ConfigSettings

    ''' <summary>
    ''' Reads and writes through to whatever ConfigSettings object mConfig currently holds.
    ''' </summary>
    Public Property ConnString() As String
        Get
            Return mConfig.ConnectionString
        End Get
        Set(ByVal Value As String)
            mConfig.ConnectionString = Value
        End Set
    End Property


    Public Property Config() As ConfigSettings
        Get
            Return mConfig
        End Get
        Set(ByVal Value As ConfigSettings)
            mConfig = Value
        End Set
    End Property


    Public Sub New()
        mConfig = New ConfigSettings
    End Sub

    ''' <summary>
    ''' Defaults to SqlClient, the only provider whose readers GetReader can cast.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        mConfig = New ConfigSettings(DataProviderType.Sql, ConnectionString)
    End Sub

    Public Sub New(ByVal ConnectionString As String, ByVal DPT As DataProviderType)
        mConfig = New ConfigSettings(DPT, ConnectionString)
    End Sub

    ''' <summary>
    ''' A Provider value outside the three cases leaves mConnection unchanged, either the previous
    ''' connection or Nothing.
    ''' </summary>
    Private Sub Connect(ByVal Config As ConfigSettings)
        'Create connection instance based on config info
        Select Case Config.Provider
            Case DataProviderType.Odbc
                mConnection = New System.Data.Odbc.OdbcConnection(Config.ConnectionString)
            Case DataProviderType.OleDb
                mConnection = New System.Data.OleDb.OleDbConnection(Config.ConnectionString)
            Case DataProviderType.Sql
                mConnection = New System.Data.SqlClient.SqlConnection(Config.ConnectionString)
        End Select

        ' Callers receive a plain Exception carrying only the original message, so they cannot
        ' catch provider-specific exception types.
        Try
            mConnection.Open()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' With no Pairs, Params is an empty array and each loop runs zero times. Odbc and OleDb bind
    ''' parameters by position, so Pair order must match placeholder order there.
    ''' </summary>
    Private Sub CreateCommand(ByVal Config As ConfigSettings, ByVal CommandText As String, _
        ByVal CommandType As CommandType, ByVal ParamArray Params() As Pair)
        'Create command instance based on config info
        Select Case Config.Provider
            Case DataProviderType.Odbc
                mCommand = New System.Data.Odbc.OdbcCommand(CommandText)
                For Each p As Pair In Params
                    Dim prm As New System.Data.Odbc.OdbcParameter(p.Name, p.Value)
                    mCommand.Parameters.Add(prm)
                Next
            Case DataProviderType.OleDb
                mCommand = New System.Data.OleDb.OleDbCommand(CommandText)
                For Each p As Pair In Params
                    Dim prm As New System.Data.OleDb.OleDbParameter(p.Name, p.Value)
                    mCommand.Parameters.Add(prm)
                Next
            Case DataProviderType.Sql
                mCommand = New System.Data.SqlClient.SqlCommand(CommandText)
                For Each p As Pair In Params
                    Dim prm As New System.Data.SqlClient.SqlParameter(p.Name, p.Value)
                    mCommand.Parameters.Add(prm)
                Next
        End Select

        ' Set after the Select so it applies whichever provider built the command.
        mCommand.CommandType = CommandType
    End Sub

    ''' <summary>
    ''' Every ArrayList element must be a Pair, or the For Each conversion throws
    ''' InvalidCastException.
    ''' </summary>
    Private Sub CreateCommand(ByVal Config As ConfigSettings, ByVal CommandText As String, _
        ByVal CommandType As CommandType, ByVal Params As ArrayList)
        'Create command instance based on config info
        Select Case Config.Provider
            Case DataProviderType.Odbc
                mCommand = New System.Data.Odbc.OdbcCommand(CommandText)
                For Each p As Pair In Params
                    Dim prm As New System.Data.Odbc.OdbcParameter(p.Name, p.Value)
                    mCommand.Parameters.Add(prm)
                Next
            Case DataProviderType.OleDb
                mCommand = New System.Data.OleDb.OleDbCommand(CommandText)
                For Each p As Pair In Params
                    Dim prm As New System.Data.OleDb.OleDbParameter(p.Name, p.Value)
                    mCommand.Parameters.Add(prm)
                Next
            Case DataProviderType.Sql
                mCommand = New System.Data.SqlClient.SqlCommand(CommandText)
                For Each p As Pair In Params
                    Dim prm As New System.Data.SqlClient.SqlParameter(p.Name, p.Value)
                    mCommand.Parameters.Add(prm)
                Next
        End Select

        mCommand.CommandType = CommandType
    End Sub

    ''' <summary>
    ''' Wraps the current mCommand, so CreateCommand must already have run with the same provider,
    ''' or the CType conversion fails.
    ''' </summary>
    Private Function CreateAdapter(ByVal Config As ConfigSettings) As System.Data.IDataAdapter
        Dim adapter As System.Data.IDataAdapter
        'Create adapter instance based on config info
        Select Case Config.Provider
            Case DataProviderType.Odbc
                adapter = New System.Data.Odbc.OdbcDataAdapter(CType(mCommand, System.Data.Odbc.OdbcCommand))
            Case DataProviderType.OleDb
                adapter = New System.Data.OleDb.OleDbDataAdapter(CType(mCommand, System.Data.OleDb.OleDbCommand))
            Case DataProviderType.Sql
                adapter = New System.Data.SqlClient.SqlDataAdapter(CType(mCommand, System.Data.SqlClient.SqlCommand))
        End Select
        Return adapter
    End Function

    ''' <summary>
    ''' Scalar and adapter paths close the connection themselves; the reader path leaves it open for
    ''' the caller.
    ''' </summary>
    Private Function ExecuteQuery(ByVal ResultType As ReturnType) As Object
        Dim result As Object

        Connect(Me.mConfig)
        mCommand.Connection = mConnection

        If ResultType = ReturnType.DataScalarType Then
            result = mCommand.ExecuteScalar()
            mConnection.Close()
        Else
            If ResultType = ReturnType.DataReaderType Then
                ' CloseConnection ties the connection to the reader, so closing the returned
                ' reader also closes the connection.
                result = mCommand.ExecuteReader(CommandBehavior.CloseConnection)
            Else 'DataSet or XML
                'Create adapter instance
                Dim adapter As System.Data.IDataAdapter = Me.CreateAdapter(mConfig)
                Dim ds As New DataSet
                ' Fill finds the connection already open and leaves it open, which is why the next
                ' line closes it explicitly.
                adapter.Fill(ds)
                mConnection.Close()
                If ResultType = ReturnType.DataSetType Then
                    result = ds
                Else
                    ' Any ResultType other than scalar, reader or DataSet reaches this branch and
                    ' is returned as XML wrapping the filled DataSet.
                    result = New System.Xml.XmlDataDocument(ds)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Closes only the connection from the most recent call, for example after reading from a
    ''' GetReader result.
    ''' </summary>
    Public Sub Close()
        mConnection.Close()
    End Sub

    Public Function ExecuteQuery(ByVal ResultType As ReturnType, ByVal CommandText As String) As Object
        ' Text command with no parameters; the empty ParamArray adds none.
        Me.CreateCommand(mConfig, CommandText, CommandType.Text)
        Return ExecuteQuery(ResultType)
    End Function

    Public Function ExecuteQuery(ByVal ResultType As ReturnType, ByVal CommandText As String, _
        ByVal Commandtype As CommandType, ByVal ParamArray Params() As Pair) As Object
        Me.CreateCommand(mConfig, CommandText, Commandtype, Params)
        Return ExecuteQuery(ResultType)
    End Function

    ''' <summary>
    ''' Returns the provider's affected-row count, for example 3 after an UPDATE that changes three
    ''' rows.
    ''' </summary>
    Private Function ExecuteNonQuery() As Integer
        Dim result As Integer

        Connect(mConfig)
        mCommand.Connection = mConnection

        result = mCommand.ExecuteNonQuery()
        mConnection.Close()
        Return result
    End Function

    Public Function ExecuteNonQuery(ByVal CommandText As String) As Integer
        CreateCommand(mConfig, CommandText, CommandType.Text)
        Return ExecuteNonQuery()
    End Function

    Public Function ExecuteNonQuery(ByVal CommandText As String, _
        ByVal CommandType As CommandType, ByVal ParamArray Params() As Pair) As Integer
        CreateCommand(mConfig, CommandText, CommandType, Params)
        Return ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Only the non-query path accepts an ArrayList of Pairs.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal CommandText As String, _
        ByVal CommandType As CommandType, ByVal Params As ArrayList) As Integer
        CreateCommand(mConfig, CommandText, CommandType, Params)
        Return ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Keeps only the first result set of a batch; a command that produces no result set leaves
    ''' Tables empty, and Tables(0) then throws.
    ''' </summary>
    Public Function GetTable(ByVal CommandText As String) As DataTable
        Dim ds As DataSet = CType(ExecuteQuery(ReturnType.DataSetType, CommandText), DataSet)
        Return ds.Tables(0)
    End Function

    Public Function GetTable(ByVal CommandText As String, ByVal Commandtype As CommandType, _
            ByVal ParamArray Params() As Pair) As DataTable
        Dim ds As DataSet = CType(ExecuteQuery(ReturnType.DataSetType, CommandText, Commandtype, Params), DataSet)
        Return ds.Tables(0)
    End Function

    ''' <summary>
    ''' ExecuteScalar yields the first column of the first row, or Nothing when no rows come back.
    ''' </summary>
    Public Function GetValue(ByVal CommandText As String) As Object
        Return ExecuteQuery(ReturnType.DataScalarType, CommandText)
    End Function

    Public Function GetValue(ByVal CommandText As String, ByVal Commandtype As CommandType, _
        ByVal ParamArray Params() As Pair) As Object
        Return ExecuteQuery(ReturnType.DataScalarType, CommandText, Commandtype, Params)
    End Function

    ''' <summary>
    ''' The CType works only with the Sql provider; an Odbc or OleDb reader throws
    ''' InvalidCastException here. Closing the returned reader releases its connection.
    ''' </summary>
    Public Function GetReader(ByVal CommandText As String) As SqlClient.SqlDataReader
        Return CType(ExecuteQuery(ReturnType.DataReaderType, CommandText), SqlClient.SqlDataReader)
    End Function

    Public Function GetReader(ByVal CommandText As String, ByVal Commandtype As CommandType, _
        ByVal ParamArray Params() As Pair) As SqlClient.SqlDataReader
        Return CType(ExecuteQuery(ReturnType.DataReaderType, CommandText, Commandtype, Params), SqlClient.SqlDataReader)
    End Function
End Class

''' <summary>
''' Name/value carrier whose two values go straight into the provider parameter constructors in
''' CreateCommand.
''' </summary>
Public Class Pair
    Private mFirst As String
    Private mSecond As Object

    Public Sub New(ByVal Name As String, ByVal Value As Object)
        mFirst = Name
        mSecond = Value
    End Sub

    Public Property Name() As String
        Get
            Return mFirst
        End Get
        Set(ByVal Value As String)
            mFirst = Value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return mSecond
        End Get
        Set(ByVal Value As Object)
            mSecond = Value
        End Set
    End Property
End Class
#End Region
