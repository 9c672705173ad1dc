Public Enum DataProviderType
    Sql
    OleDb
    Odbc
End Enum

' Return types
Public Enum ReturnType
    DataSetType
    DataReaderType
    XmlDocumnetType
    DataScalarType
    ''' <summary>
    ''' Shares value 3 with DataScalarType, so the two compare equal.
    ''' </summary>
    [Long] = DataScalarType
    ''' <summary>
    ''' Numbering continues after [Long], giving this the value 4.
    ''' </summary>
    DataTable
End Enum
