''' <summary>
''' Enumerates three provider kinds and four result shapes; later ReturnType names are aliases of
''' earlier values.
''' </summary>
Public Enum DataProviderType
    Sql
    OleDb
    Odbc
End Enum

Public Enum ReturnType
    DataSetType
    DataReaderType
    XmlDocumnetType
    DataScalarType
    ''' <summary>
    ''' Aliases share values, so DataSet, TableFirst and TypeDataSet all equal DataSetType, which is
    ''' 0.
    ''' </summary>
    DataSet = DataSetType
    TableFirst = DataSetType
    TypeDataSet = DataSetType
    DataReader = DataReaderType
    SingleValue = DataScalarType
    XmlScalar = DataScalarType
End Enum
