''' <summary>
''' Holds a data provider type and a connection string together; the constructor sets both, and each
''' property reads or replaces its own field without checking the value.
''' </summary>
Public Class ConfigSettings
    Private mProvider As DataProviderType
    Private mConnString As String

    Sub New(ByVal Provider As DataProviderType, ByVal ConnString As String)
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
