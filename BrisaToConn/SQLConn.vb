Imports System.Data.SqlClient
Public Module SQLConn
    ''' <summary>
    ''' Shared connection string that every method below reads each time it builds a connection. It
    ''' must be set before the first call. No connection is kept between calls, so changing it
    ''' affects only the calls made afterwards.
    ''' </summary>
    Public ConnString As String
    ''' <summary>
    ''' Property access to the same shared field, so setting ConnectionString and setting ConnString
    ''' directly are interchangeable.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return SQLConn.ConnString
        End Get

        Set(ByVal Value As String)
            SQLConn.ConnString = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs plain command text as a scalar query through ExecuteQuery with no parameters and
    ''' returns the single value that DataInterface produces.
    ''' </summary>
    Public Function GetValue(ByVal CommandText As String) As Object
        Return ExecuteQuery(ReturnType.DataScalarType, CommandText, System.Data.CommandType.Text)
    End Function
    ''' <summary>
    ''' Same scalar path, but with a chosen command type and parameter pairs, which are forwarded
    ''' unchanged.
    ''' </summary>
    Public Function GetValue(ByVal CommandText As String, ByVal CommandType As System.Data.CommandType, ByVal ParamArray Params() As Pair) As Object
        Return ExecuteQuery(ReturnType.DataScalarType, CommandText, CommandType, Params)
    End Function
    ''' <summary>
    ''' Reader variant. ExecuteQuery returns Object, and the implicit conversion to SqlDataReader
    ''' throws at run time if DataInterface returns anything other than a reader for DataReaderType.
    ''' </summary>
    Public Function GetReader(ByVal CommandText As String) As SqlDataReader
        Return ExecuteQuery(ReturnType.DataReaderType, CommandText, System.Data.CommandType.Text)
    End Function
    Public Function GetReader(ByVal CommandText As String, ByVal Commandtype As System.Data.CommandType, ByVal ParamArray Params() As Pair) As SqlDataReader
        Return ExecuteQuery(ReturnType.DataReaderType, CommandText, Commandtype, Params)
    End Function

    ''' <summary>
    ''' Each ExecuteQuery call builds a new DataInterface for the SQL provider from the current
    ''' ConnString and drops the reference afterwards, so calls share no state. The shape of the
    ''' result depends on Rt.
    ''' </summary>
    Public Function ExecuteQuery(ByVal Rt As ReturnType, ByVal CommandText As String, Optional ByVal CommandType As System.Data.CommandType = System.Data.CommandType.Text) As Object
        Dim DI As New DataInterface(ConnString, DataProviderType.Sql)
        ' An empty Pair array is passed, so this overload never sends parameters.
        ExecuteQuery = DI.ExecuteQuery(Rt, CommandText, CommandType, New Pair() {})
        DI = Nothing
    End Function
    ''' <summary>
    ''' Delegates to the three-argument overload with Text type and an empty parameter list.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal CommandText As String) As Integer
        Return ExecuteNonQuery(CommandText, CommandType.Text, New Pair() {})
    End Function
    Public Function ExecuteQuery(ByVal Rt As ReturnType, ByVal CommandText As String, ByVal CommandType As System.Data.CommandType, ByVal ParamArray Pairs() As Pair) As Object
        Dim DI As New DataInterface(ConnString, DataProviderType.Sql)
        ExecuteQuery = DI.ExecuteQuery(Rt, CommandText, CommandType, Pairs)
        DI = Nothing
    End Function
    ''' <summary>
    ''' Goes through the single-argument ExecuteNonQuery of DataInterface rather than the parameter
    ''' overload below. The returned count is whatever that call reports.
    ''' </summary>
    Public Function ExcuteNonQuery(ByVal CommandText As String) As Integer
        Dim di As New DataInterface(ConnString, DataProviderType.Sql)
        Dim rt As Integer = 0
        rt = di.ExecuteNonQuery(CommandText)
        di = Nothing
        Return rt
    End Function
    ''' <summary>
    ''' Returns the affected-row count reported by DataInterface for the statement or procedure,
    ''' with the pairs forwarded as given.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal ParamArray Pairs() As Pair) As Integer
        Dim DI As New DataInterface(ConnString, DataProviderType.Sql)
        Dim nRtn As Integer = 0
        nRtn = DI.ExecuteNonQuery(SQL, CommandType, Pairs)
        DI = Nothing
        Return nRtn
    End Function
    Public Function InsertRow(ByVal Table As String, ByVal Fields As ArrayList) As Boolean
        Dim objConn As New SqlConnection(ConnString)
        Dim sqlstr As String = "Insert Into [" & Table & "] ("
        Dim i As Integer
        For i = 0 To Fields.Count - 1 Step 2
            sqlstr += "[" & CStr(Fields(i)) & "],"
        Next
        ' Removes the trailing comma. With an empty list it removes the opening parenthesis
        ' instead, and the server rejects the resulting text.
        sqlstr = sqlstr.Substring(0, sqlstr.Length - 1)
        sqlstr &= ") values("
        ' This second pass writes a placeholder for each odd index, so the placeholders are
        ' numbered 1, 3, 5 rather than 1, 2, 3.
        For i = 1 To Fields.Count - 1 Step 2
            sqlstr += "@value" & i.ToString & ","
        Next
        sqlstr = sqlstr.Substring(0, sqlstr.Length - 1)
        sqlstr &= ")"
        Dim objcmd As New SqlCommand(sqlstr, objConn)
        ' Binding uses the same odd indexes, which keeps each placeholder tied to the value that
        ' follows its name. AddWithValue infers each SQL type from the .NET type of the value.
        For i = 1 To Fields.Count - 1 Step 2
            objcmd.Parameters.AddWithValue("@value" & i.ToString, Fields(i))
        Next
        Try
            objConn.Open()
            objcmd.ExecuteNonQuery()
            Return True
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        Finally
            ' The connection is disposed whether or not the insert succeeded, and disposing it
            ' also closes it.
            objConn.Dispose()
            objcmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fetches a server-generated NEWID() value through the scalar-to-string path of GetStrBySQL.
    ''' </summary>
    Public Function GetNewID() As String
        GetNewID = GetStrBySQL("select NewID()")
    End Function
    ''' <summary>
    ''' Builds the same alternating-pair insert as InsertRow and hands the new row's identity back
    ''' through the ByRef ID.
    ''' </summary>
    Public Function InsertRowRtID(ByVal Table As String, ByVal Fields As ArrayList, ByRef ID As Long) As Boolean
        Dim objConn As New SqlConnection(ConnString)
        Dim sqlstr As String = "Insert Into [" & Table & "] ("
        Dim i As Integer
        For i = 0 To Fields.Count - 1 Step 2
            sqlstr += "[" & CStr(Fields(i)) & "],"
        Next
        sqlstr = sqlstr.Substring(0, sqlstr.Length - 1)
        sqlstr &= ") values("
        For i = 1 To Fields.Count - 1 Step 2
            sqlstr += "@value" & i.ToString & ","
        Next
        sqlstr = sqlstr.Substring(0, sqlstr.Length - 1)
        sqlstr &= ")"
        Dim objcmd As New SqlCommand(sqlstr, objConn)
        For i = 1 To Fields.Count - 1 Step 2
            ' Parameters.Add(name, value) infers each type from the value, just as AddWithValue
            ' does.
            objcmd.Parameters.Add("@value" & i.ToString, Fields(i))
        Next
        ' Every failure lands in the empty Catch below. The function then ends without reaching a
        ' Return, so it yields False and ID keeps whatever value it had before.
        Try
            objConn.Open()
            ' Appending SCOPE_IDENTITY() runs it in the same batch and scope as the insert, so the
            ' scalar result is the identity generated by this insert. The parameters are
            ' unaffected because only the command text grows.
            objcmd.CommandText &= "; SELECT SCOPE_IDENTITY()"
            ' The numeric identity is converted to Long on assignment. If the table has no
            ' identity column the result is NULL, the conversion throws, and the function returns
            ' False.
            ID = objcmd.ExecuteScalar()
            objConn.Close()
            Return True
        Catch ex As System.Exception
        Finally
            objConn.Dispose()
            objcmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Updates one column, or two when Field2 is non-empty, using parameter values. Where is raw
    ''' SQL appended after " where ", and an empty Where leaves the statement unfiltered, so every
    ''' row of the table is updated.
    ''' </summary>
    Public Function UpdateByParam(ByVal Table As String, ByVal Where As String, ByVal Field1 As String, ByVal Value1 As Object, Optional ByVal Field2 As String = "", Optional ByVal Value2 As Object = "") As Boolean
        Dim objConn As New SqlConnection(ConnString)
        Dim sqlstr As String = "update [" & Table & "] set " & "[" & Field1 & "]=@value1"
        If Field2 <> "" Then
            sqlstr &= ",[" & Field2 & "]=@value2"
        End If
        If Where <> "" Then
            sqlstr &= " where " & Where
        End If
        Dim objcmd As New SqlCommand(sqlstr, objConn)
        ' Value2 is bound only when Field2 is given, which matches the @value2 placeholder that
        ' exists only in that case.
        objcmd.Parameters.Add("@value1", Value1)
        If Field2 <> "" Then
            objcmd.Parameters.Add("@value2", Value2)
        End If
        ' Failures fall into the empty Catch, so the function returns False instead of raising. On
        ' success it returns True no matter how many rows matched.
        Try
            objConn.Open()
            objcmd.ExecuteNonQuery()
            Return True
        Catch ex As System.Exception
        Finally
            objcmd.Dispose()
            objConn.Dispose()
        End Try
    End Function
    '2007 07 05
    Public Function ConnStr() As String
        ' Returns the same value as the ConnectionString property.
        Return SQLConn.ConnString
    End Function

    ''' <summary>
    ''' Writes a byte array into one column through a DataSet round trip. The adapter selects the
    ''' column under Where, the first row's value is replaced, and Update sends only that changed
    ''' row through an UpdateCommand built from the same Where. That UPDATE text carries the Where
    ''' rather than a key, so every row matching Where receives Values.
    ''' </summary>
    Public Function UpdateBinary(ByVal TableName As String, ByVal FieldName As String, ByVal Values() As Byte, ByVal Where As String) As Boolean
        ' 2007 08 02 修改
        Dim sqlconns As New SqlConnection(SQLConn.ConnString)
        Dim sqladp As New SqlDataAdapter("select [" & FieldName & "] from [" & TableName & "]" & IIf(Where <> "", " where " & Where, ""), sqlconns)
        Dim mds As New DataSet
        sqladp.UpdateCommand = New SqlCommand("update [" & TableName & "] set [" & FieldName & "]=@value" & IIf(Where <> "", " where " & Where, ""), sqlconns)
        ' Size 0 with source column FieldName makes the adapter take @value from the changed row's
        ' FieldName column at update time.
        sqladp.UpdateCommand.Parameters.Add("@value", SqlDbType.VarBinary, 0, FieldName)
        Try
            sqladp.Fill(mds)
            ' When no row matches, nothing is written and Exit Function returns the default False.
            If mds.Tables(0).Rows.Count > 0 Then
                mds.Tables(0).Rows(0).Item(0) = Values
                ' GetChanges limits the update to the single modified row, so the UpdateCommand
                ' runs once.
                sqladp.Update(mds.GetChanges())
                Return True
            Else
                Exit Function
                '不存在记录 可以自己根据情况添加话处理
            End If
        Catch e As System.Exception
            ' Errors are rewrapped as NotSupportedException with the original message, a
            ' convention most methods below share.
            Throw New System.NotSupportedException(e.Message)
        Finally
            ' Fill opens and closes the connection itself, so this Close only matters if something
            ' left the connection open.
            sqlconns.Close()
            sqladp.Dispose()
            mds.Dispose()
            sqlconns.Dispose()
        End Try
    End Function
#Region "function"
    ''' <summary>
    ''' Runs a plain-text query through DataInterface with no parameters.
    ''' </summary>
    Public Function GetTable(ByVal CommandText As String) As DataTable
        Return GetTable(CommandText, CommandType.Text, New Pair() {})
    End Function
    ''' <summary>
    ''' The result table comes from DataInterface, with the pairs forwarded as given.
    ''' </summary>
    Public Function GetTable(ByVal CommandText As String, ByVal CommandType As System.Data.CommandType, ByVal ParamArray Pairs() As Pair) As DataTable
        Dim DI As New DataInterface(ConnString, DataProviderType.Sql)
        GetTable = DI.GetTable(CommandText, CommandType, Pairs)
        DI = Nothing
    End Function
    ''' <summary>
    ''' Selects every column of one table, with Where as raw SQL text. An empty Where returns the
    ''' whole table, and only the first result table is returned.
    ''' </summary>
    Public Function GetTable(ByVal TableName As String, ByVal Where As String) As DataTable
        Dim sqlconns As New SqlConnection(SQLConn.ConnString)
        Dim sqladp As New SqlDataAdapter("select * from [" & TableName & "]" & IIf(Where <> "", " where " & Where, ""), sqlconns)
        Dim mds As New DataSet
        Try
            sqladp.Fill(mds)
            Return mds.Tables(0)
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            sqlconns.Close()
            sqladp.Dispose()
            mds.Dispose()
            sqlconns.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the first value of FieldName where ParaName equals ParaValue, which is bound as a
    ''' parameter. The connection is opened before the Try, so a failed open surfaces unwrapped.
    ''' </summary>
    Public Function GetIntByPara(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Object) As Integer
        ' 2007 08 03 办 公室
        Dim Strsql As String = "select Top 1 [" & FieldName & "] from [" & TableName & "] where [" & ParaName & "]=@paravalue"
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Returnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Sqlcmd.Parameters.Add("@paravalue", ParaValue)
        Try
            ' When no row matches, the result is Nothing and converts to 0. A NULL column value
            ' cannot convert to Integer, so it ends up as a NotSupportedException.
            Returnvalue = Sqlcmd.ExecuteScalar()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
            Sqlcmd.Dispose()
            Sqlcmd.Connection.Dispose()
        End Try
        Return Returnvalue
    End Function
    ''' <summary>
    ''' Runs any scalar query and converts the result to Integer. NULL becomes 0, a missing row
    ''' gives Nothing (which also converts to 0), and a value that cannot convert raises
    ''' NotSupportedException.
    ''' </summary>
    Public Function GetIntBySQL(ByVal queryString As String) As Integer
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlcmd As New SqlCommand(queryString, Sqlconn)
        Dim Returnvalue As Integer = 0
        Dim Value As Object
        Sqlcmd.Connection.Open()
        Try
            Value = Sqlcmd.ExecuteScalar()
            Returnvalue = IIf(IsDBNull(Value), 0, Value)
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Returnvalue

    End Function
    ''' <summary>
    ''' Builds the filter by writing the integer into the SQL text, so ParaValue 7 gives "where
    ''' Id=7". The names are inserted without brackets.
    ''' </summary>
    Public Function GetIntByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Int32) As Int32
        Dim Strsql As String = "select Top 1 " & FieldName & " from " & TableName & " where  " & ParaName & "=" & ParaValue & ""
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Returnvalue As Int32 = 0
        Sqlcmd.Connection.Open()
        Try
            ' IIf evaluates all of its arguments, so ExecuteScalar runs twice: the first result
            ' decides whether the value was NULL, and the second supplies the returned value. The
            ' IIf lookups below follow the same pattern.
            Returnvalue = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), 0, Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Returnvalue
    End Function
    ''' <summary>
    ''' Counts rows under an optional raw Where, with TableName inserted unbracketed. The COUNT
    ''' result converts to Long.
    ''' </summary>
    Public Function GetRecordCount(ByVal TableName As String, Optional ByVal Where As String = "") As Long
        Dim Sqlconn As New SqlConnection(ConnString)
        ' The connection is opened before the command is built and outside the Try, so a failed
        ' open surfaces unwrapped.
        Sqlconn.Open()
        Dim Sqlcmd As New SqlCommand("select count(*) from " & TableName & "" & IIf(Where = "", "", " where " & Where), Sqlconn)
        Try
            GetRecordCount = Sqlcmd.ExecuteScalar()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlconn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Counts rows where Para1 equals ParaValue1 and, when Para2 is non-empty, Para2 also equals
    ''' ParaValue2. Both values are bound as parameters.
    ''' </summary>
    Public Function GetRecordCount(ByVal TableName As String, ByVal Para1 As String, ByVal ParaValue1 As String, Optional ByVal Para2 As String = "", Optional ByVal ParaValue2 As String = "") As Long
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlcmd As SqlCommand
        Dim Strsql As String = "select count(*) from [" & TableName & "] where [" & Para1 & "]=@para1"
        If Para2 <> "" Then Strsql &= " and [" & Para2 & "]=@para2"
        Sqlconn.Open()
        Sqlcmd = New SqlCommand(Strsql, Sqlconn)
        Sqlcmd.Parameters.Add("@para1", ParaValue1)
        If Para2 <> "" Then Sqlcmd.Parameters.Add("@para2", ParaValue2)
        Try
            Return Sqlcmd.ExecuteScalar()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlconn.Close()
            Sqlconn.Dispose()
            Sqlcmd.Dispose()
            Sqlconn = Nothing
            Sqlcmd = Nothing
        End Try
    End Function


    ''' <summary>
    ''' String lookup with a parameterized filter. A NULL result becomes "", and the returned text
    ''' is trimmed, so fixed-width character columns come back without padding.
    ''' </summary>
    Public Function GetStrByStr(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As String
        Dim Strsql As String = "select Top 1 " & FieldName & " from " & TableName & " where  " & ParaName & "=@paravalue"
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        ' If(ParaValue, "") replaces a Nothing argument with an empty string, so the parameter
        ' always carries a value.
        Sqlcmd.Parameters.AddWithValue("@paravalue", If(ParaValue, ""))
        Dim Rtnstr As String = ""
        Sqlcmd.Connection.Open()
        Try
            ' When no row matches, the second ExecuteScalar gives Nothing and Trim(Nothing)
            ' returns "". Callers therefore see "" both for a missing row and for NULL.
            Rtnstr = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), "", Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Trim(Rtnstr)
    End Function
    ''' <summary>
    ''' Runs any scalar query and returns the result as trimmed text, mapping NULL to "". GetNewID
    ''' relies on this path.
    ''' </summary>
    Public Function GetStrBySQL(ByVal queryString As String) As String
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim sqlcmd As New SqlCommand(queryString, Sqlconn)
        Dim strrtn As String = ""
        Dim Value As Object
        sqlcmd.Connection.Open()
        Try
            Value = sqlcmd.ExecuteScalar()
            strrtn = IIf(IsDBNull(Value), "", Value)
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            sqlcmd.Connection.Close()
        End Try
        Return Trim(strrtn)
    End Function
    ''' <summary>
    ''' Where is required raw SQL. An empty Where leaves a dangling " where " that the server
    ''' rejects.
    ''' </summary>
    Public Function GetStrByWhere(ByVal FieldName As String, ByVal TableName As String, ByVal Where As String) As String
        Dim Strsql As String = "select Top 1 " & FieldName & " from " & TableName & " where " & Where
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Rtnstr As String = ""
        Sqlcmd.Connection.Open()
        Try
            Rtnstr = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), "", Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Trim(Rtnstr)
    End Function
    ''' <summary>
    ''' Integer-filter version of GetStrByStr, with the value written into the SQL text.
    ''' </summary>
    Public Function GetStrByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As String
        Dim Strsql As String = "select Top 1 " & FieldName & " from " & TableName & " where  " & ParaName & "=" & ParaValue & ""

        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Rtnstr As String = ""

        Sqlcmd.Connection.Open()
        Try
            Rtnstr = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), "", Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Trim(Rtnstr)
    End Function
    ''' <summary>
    ''' Reads a bit-like value, and both NULL and a missing row yield False. The second name/value
    ''' condition is added only when ParaName2 is non-empty.
    ''' </summary>
    Public Function GetBitByStr(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String, Optional ByVal ParaName2 As String = "", Optional ByVal ParaValue2 As String = "") As Boolean
        Dim Strsql As String = "select Top 1 [" & FieldName & "] from [" & TableName & "] where  [" & ParaName & "]=@paravalue"
        If ParaName2 <> "" Then Strsql &= " and [" & ParaName2 & "]=@paravalue2"
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@paravalue", If(ParaValue, ""))
        If ParaName2 <> "" Then Sqlcmd.Parameters.AddWithValue("@paravalue2", If(ParaValue2, ""))
        Dim boolrtn As Boolean = False
        Sqlcmd.Connection.Open()
        Try
            ' The result converts to Boolean by the usual rules, so a nonzero number gives True.
            boolrtn = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), False, Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return boolrtn
    End Function
    ''' <summary>
    ''' Uses bracketed names and writes the integer filter directly into the text, so ParaValue 3
    ''' gives "[Id]=3".
    ''' </summary>
    Public Function GetBitByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As Boolean
        Dim Strsql As String = "select Top 1 [" & FieldName & "] from [" & TableName & "] where  [" & ParaName & "]=" & ParaValue & ""

        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim boolrtn As Boolean = False
        Sqlcmd.Connection.Open()
        Try
            boolrtn = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), False, Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return boolrtn
    End Function
    ''' <summary>
    ''' A NULL date is replaced by the current time moved back 100 years. A missing row instead
    ''' converts Nothing to the default Date value, so NULL and a missing row give different
    ''' results.
    ''' </summary>
    Public Function GetDateByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As Date
        Dim Strsql As String = "select Top 1 " & FieldName & " from " & TableName & " where  " & ParaName & "=" & ParaValue & ""

        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Datertn As Date
        Sqlcmd.Connection.Open()
        Try
            Datertn = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), DateAdd(DateInterval.Year, -100, Now()), Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Datertn
    End Function
    ''' <summary>
    ''' Follows the same NULL and missing-row rules as GetDateByInt, with the filter value bound as
    ''' a string parameter.
    ''' </summary>
    Public Function GetDateByStr(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As Date
        Dim Strsql As String = "select Top 1 " & FieldName & " from " & TableName & " where  " & ParaName & "=@paravalue"

        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@paravalue", If(ParaValue, ""))
        Dim Datertn As Date
        Sqlcmd.Connection.Open()
        Try
            Datertn = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), DateAdd(DateInterval.Year, -100, Now()), Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Datertn
    End Function
#End Region
#Region "Delete"
    ''' <summary>
    ''' Deletes rows whose column equals the integer written into the text and returns the
    ''' affected-row count. A result of 0 means nothing matched.
    ''' </summary>
    Public Function DelByInt(ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Int32) As Int32
        Dim StrSQL As String = "DELETE FROM " & TableName & " WHERE " & ParaName & " =" & ParaValue
        Dim Sqlcmd As New SqlCommand(StrSQL, New SqlConnection(SQLConn.ConnString))
        Dim Rtn As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtn = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtn
    End Function
    ''' <summary>
    ''' Uses bracketed names with a bound value. Unlike DelByInt, the open happens inside the Try,
    ''' so connection failures are also rewrapped, and the Finally disposes both objects.
    ''' </summary>
    Public Function DelByPara(ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Object) As Int32
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Strsql As String = "delete from [" & TableName & "] where [" & ParaName & "]=@para1"
        Dim Sqlcmd As New SqlCommand(Strsql, Sqlconn)
        Sqlcmd.Parameters.Add("@para1", ParaValue)
        Dim Rtnvalue As Int32 = 0
        Try
            Sqlconn.Open()
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Dispose()
            Sqlconn.Close()
            Sqlconn.Dispose()
            Sqlconn = Nothing
            Sqlcmd = Nothing
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' String-filter delete. A Nothing value is sent as "", which deletes the rows whose column
    ''' holds the empty string.
    ''' </summary>
    Public Function DelByStr(ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As Int32
        Dim StrSQL As String = "DELETE FROM " & TableName & " WHERE " & ParaName & "=@paravalue"
        Dim Sqlcmd As New SqlCommand(StrSQL, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@paravalue", If(ParaValue, ""))
        Dim Rtn As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtn = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtn
    End Function
    ''' <summary>
    ''' Runs any statement text. ExecuteNonQuery reports -1 for statements that are not inserts,
    ''' updates or deletes.
    ''' </summary>
    Public Function DelBySQL(ByVal StrSQL As String) As Integer
        Dim Sqlcmd As New SqlCommand(StrSQL, New SqlConnection(SQLConn.ConnString))
        Dim Rtn As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtn = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtn
    End Function
#End Region
#Region "Update"
    ''' <summary>
    ''' Writes 1 or 0 into the text for the Boolean and appends ParaSQL as the raw condition. Unlike
    ''' its neighbours, it reports failure by returning the exception message and returns "" on
    ''' success. A failed open still throws, because the open happens before the Try.
    ''' </summary>
    Public Function UpdateBitBySQL(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Boolean, ByVal ParaSQL As String) As String
        Dim StrSql As String = "UPDATE " & TableName & " SET " & DataFieldName & " = " & IIf(DataFieldValue = True, 1, 0) & " WHERE " & ParaSQL
        Dim Sqlcmd As New SqlCommand(StrSql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Connection.Open()
        Try
            Sqlcmd.ExecuteNonQuery()
            Return ""
        Catch ex As System.Exception
            Return ex.Message
        Finally
            Sqlcmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' The field value is bound as a parameter while the integer filter is written into the text.
    ''' Returns the affected-row count.
    ''' </summary>
    Public Function UpdateStrByInt(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As String, ByVal Para As String, ByVal ParaValue As Integer) As Integer
        Dim Strsql As String = "UPDATE " & TableName & " SET " & DataFieldName & " = @fieldvalue WHERE " & Para & " = " & ParaValue
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@fieldvalue", If(DataFieldValue, ""))
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Both the new value and the filter value are bound, and Nothing for either one is sent as "".
    ''' </summary>
    Public Function UpdateStrByStr(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As String, ByVal Para As String, ByVal ParaValue As String) As Integer
        Dim Strsql As String = "UPDATE " & TableName & " SET " & DataFieldName & " = @fieldvalue WHERE " & Para & " = @paravalue"

        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@fieldvalue", If(DataFieldValue, ""))
        Sqlcmd.Parameters.AddWithValue("@paravalue", If(ParaValue, ""))
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
            Sqlcmd.Dispose()
            Sqlcmd.Connection.Dispose()
            Sqlcmd = Nothing
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Uses bracketed names and Parameters.Add(name, value) binding for both values, so the SQL
    ''' type of ParaValue follows its .NET type.
    ''' </summary>
    Public Function UpdateByPara(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As String, ByVal Para As String, ByVal ParaValue As Object) As Integer

        ' 2007 08 03 办 公室
        Dim Strsql As String = "UPDATE [" & TableName & "] SET [" & DataFieldName & "] = @fieldvalue WHERE [" & Para & "] = @paravalue"

        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Parameters.Add("@fieldvalue", DataFieldValue)
        Sqlcmd.Parameters.Add("@paravalue", ParaValue)
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
            Sqlcmd.Dispose()
            Sqlcmd.Connection.Dispose()
            Sqlcmd = Nothing
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Builds the same statement as UpdateIntByStr: the integer value is written into the text and
    ''' the filter is bound as a string parameter.
    ''' </summary>
    Public Function UpdateIntByInt(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Integer, ByVal Para As String, ByVal ParaValue As String) As Integer
        Dim Strsql As String = "UPDATE " & TableName & " SET " & DataFieldName & " = " & DataFieldValue & " WHERE " & Para & " = @paravalue"

        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@paravalue", If(ParaValue, ""))
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Writes the integer value directly into the SET clause, so 5 gives "SET Qty = 5".
    ''' </summary>
    Public Function UpdateIntByStr(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Integer, ByVal Para As String, ByVal ParaValue As String) As Integer
        Dim Strsql As String = "UPDATE " & TableName & " SET " & DataFieldName & " = " & DataFieldValue & " WHERE " & Para & " = @paravalue"
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@paravalue", If(ParaValue, ""))
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Both the new integer and the raw ParaSQL condition go straight into the text, so ParaSQL
    ''' must be non-empty.
    ''' </summary>
    Public Function UpdateIntBySQL(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Integer, ByVal ParaSQL As String) As Integer
        Dim Strsql As String = "UPDATE " & TableName & " SET " & DataFieldName & " = " & DataFieldValue & " WHERE " & ParaSQL
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()

        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Uses bracketed names with a bound string value and a raw ParaSQL condition.
    ''' </summary>
    Public Function UpdateStrBySQL(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As String, ByVal ParaSQL As String) As Integer
        Dim Strsql As String = "UPDATE [" & TableName & "] SET [" & DataFieldName & "] = @fieldvalue WHERE " & ParaSQL
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Sqlcmd.Parameters.AddWithValue("@fieldvalue", If(DataFieldValue, ""))
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' SetSQL and ParaSQL are raw SQL fragments, for example SetSQL "[A]=1,[B]=2". The inner Try
    ''' converts execution errors, and the outer Try catches those again along with a failed open.
    ''' Callers therefore always receive a NotSupportedException carrying the original message.
    ''' </summary>
    Public Function UpdateBySQL(ByVal TableName As String, ByVal SetSQL As String, ByVal ParaSQL As String) As Integer
        Dim Strsql As String = "UPDATE [" & TableName & "] SET " & SetSQL & " WHERE " & ParaSQL
        Dim Sqlcmd As New SqlCommand(Strsql, New SqlConnection(SQLConn.ConnString))
        Dim Rtnvalue As Integer = 0
        Try
            Sqlcmd.Connection.Open()
            Try
                Rtnvalue = Sqlcmd.ExecuteNonQuery()
            Catch e As System.Exception
                Throw New System.NotSupportedException(e.Message)
            Finally
                Sqlcmd.Connection.Close()
            End Try
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            ' The connection is disposed on every path, and the command's reference to it is
            ' cleared.
            Sqlcmd.Connection.Dispose()
            Sqlcmd.Connection = Nothing
        End Try
        Return Rtnvalue
    End Function
#End Region
#Region "DataTable"
    ''' <summary>
    ''' vRecordNumber 0 means no row limit, and any other value adds TOP n: 5 with ItemSQL "a,b"
    ''' gives "SELECT TOP 5 a,b FROM T where ...". ParaSQL is required because " where " is always
    ''' appended.
    ''' </summary>
    Public Function GetDataTableByFormat(ByVal vRecordNumber As Integer, ByVal ItemSQL As String, ByVal TableName As String, ByVal ParaSQL As String) As DataTable
        Dim Strtop As String
        If vRecordNumber = 0 Then
            Strtop = ""
        Else
            Strtop = "TOP " & CStr(vRecordNumber)
        End If
        Dim Sqlconns As New SqlConnection(SQLConn.ConnString)
        Dim Strsql As String = "SELECT " & _
                                Strtop & " " & _
                                ItemSQL & _
                                " FROM " & TableName & " where " & ParaSQL
        Dim Sqlcmd As New SqlCommand(Strsql, Sqlconns)
        ' The adapter opens and closes the connection during Fill, and only the first result set
        ' is returned.
        Dim Sqladp As New SqlDataAdapter(Sqlcmd)
        Dim mds As New DataSet
        Try
            Sqladp.Fill(mds)
            Return mds.Tables(0)
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlconns.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns the first table of any query text. A statement that produces no result set leaves
    ''' the DataSet empty, so Tables(0) throws and the error is rewrapped.
    ''' </summary>
    Public Function GetDataTableBySQL(ByVal SuperSQL As String) As DataTable
        Dim Sqlconns As New SqlConnection(SQLConn.ConnString)
        Dim Sqladp As New SqlDataAdapter(SuperSQL, Sqlconns)
        Dim mds As New DataSet
        Try
            Sqladp.Fill(mds)
            Return mds.Tables(0)
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlconns.Close()
            Sqlconns = Nothing
            Sqladp = Nothing
        End Try
    End Function
    Public Function GetDataTableByStrPara(ByVal SQL As String, ByVal Para1 As String, ByVal ParaValue1 As String, Optional ByVal Para2 As String = "", Optional ByVal ParaValue2 As String = "") As DataTable
        Dim Sqlconns As New SqlConnection(SQLConn.ConnString)
        Dim Sqlcmd As SqlCommand
        Dim Sqladp As SqlDataAdapter
        Dim mds As New DataSet
        Dim strsql As String = SQL & " where [" & Para1 & "]=@para1"
        If Para2 <> "" Then strsql &= " and [" & Para2 & "]=@para2"
        Sqlcmd = New SqlCommand(strsql, Sqlconns)
        Sqlcmd.Parameters.Add("@para1", ParaValue1)
        If Para2 <> "" Then
            Sqlcmd.Parameters.Add("@para2", ParaValue2)
        End If
        Sqladp = New SqlDataAdapter(Sqlcmd)
        Try
            Sqladp.Fill(mds)
            Return mds.Tables(0)
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlconns.Close()
            Sqlconns.Dispose()
            Sqlconns = Nothing
            Sqladp.Dispose()
            Sqladp = Nothing
            Sqlcmd.Dispose()
            Sqlcmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Attaches a fresh connection to the caller's command, replacing any connection it had, and
    ''' fills a table. The command keeps that connection reference after the call returns.
    ''' </summary>
    Public Function GetDataTableByCmd(ByVal Cmd As SqlClient.SqlCommand) As DataTable
        Dim Sqlconns As New SqlConnection(SQLConn.ConnString)
        Cmd.Connection = Sqlconns
        Dim Sqladp As New SqlDataAdapter(Cmd)
        Dim mds As New DataSet
        Try
            Sqladp.Fill(mds)
            Return mds.Tables(0)
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlconns.Close()
            Sqlconns = Nothing
            Sqladp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the MAX of the column, or 0 for an empty table or an all-NULL column. The result is
    ''' converted to Integer, so non-integer maxima are rounded.
    ''' </summary>
    Public Function GetMaxField(ByVal TableName As String, ByVal FieldName As String) As Integer
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlstr As String = "SELECT MAX(" & FieldName & ") AS MaxField FROM  " & TableName
        Dim Sqlcmd As New SqlCommand(Sqlstr, Sqlconn)
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), 0, Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Same as GetMaxField but with MIN. The alias in the query has no effect on the scalar result.
    ''' </summary>
    Public Function GetMinField(ByVal TableName As String, ByVal FieldName As String) As Integer
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlstr As String = "SELECT Min(" & FieldName & ") AS MaxField FROM  " & TableName
        Dim Sqlcmd As New SqlCommand(Sqlstr, Sqlconn)
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = IIf(IsDBNull(Sqlcmd.ExecuteScalar()), 0, Sqlcmd.ExecuteScalar())
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Runs any statement and returns the affected-row count.
    ''' </summary>
    Public Function ExecuteNoQueryBySQL(ByVal SQL As String) As Integer
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlcmd As New SqlCommand(SQL, Sqlconn)
        Dim Rtnvalue As Integer = 0
        Sqlcmd.Connection.Open()
        Try
            Rtnvalue = Sqlcmd.ExecuteNonQuery()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
        Return Rtnvalue
    End Function
    ''' <summary>
    ''' Returns an adapter bound to a new, unopened connection, which Fill or Update opens as
    ''' needed. The connection is not disposed here, so it lives as long as the command holds it.
    ''' </summary>
    Public Function GetDataAdapter(ByVal Cmd As SqlClient.SqlCommand) As SqlClient.SqlDataAdapter
        Dim Sqlconns As New SqlConnection(SQLConn.ConnString)
        Cmd.Connection = Sqlconns
        Dim Sqladp As New SqlDataAdapter(Cmd)
        Return Sqladp
    End Function
#End Region
    ''' <summary>
    ''' Returns the affected-row count from ExecuteNonQuery for the caller's command, not a value
    ''' read from a result. The command is left pointing at the closed connection.
    ''' </summary>
    Public Function GetIdByExcuteCmd(ByVal Cmd As SqlClient.SqlCommand) As Integer
        Dim connect As New SqlConnection(SQLConn.ConnString)
        Dim CmdResult As Integer = 0
        Cmd.Connection = connect
        connect.Open()
        Try
            CmdResult = Cmd.ExecuteNonQuery()
        Catch ex As System.Exception
            Throw New System.NotSupportedException(ex.Message)
        Finally
            connect.Close()
        End Try
        Return CmdResult
    End Function
    ''' <summary>
    ''' Same as GetIdByExcuteCmd, but errors are rewrapped as a plain Exception instead of
    ''' NotSupportedException.
    ''' </summary>
    Public Function ExecuteCmd(ByVal Cmd As SqlClient.SqlCommand) As Integer
        Dim connect As New SqlConnection(SQLConn.ConnString)
        Dim CmdResult As Integer = 0
        Cmd.Connection = connect
        connect.Open()
        Try
            CmdResult = Cmd.ExecuteNonQuery()
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message)
        Finally
            connect.Close()
        End Try
        Return CmdResult
    End Function
    ''' <summary>
    ''' Counts rows matching the raw ParaSQL condition, and the COUNT result converts to Integer.
    ''' </summary>
    Public Function GetFieldCount(ByVal TableName As String, ByVal ParaSQL As String) As Integer
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlcmd As New SqlCommand("SELECT COUNT(*) AS FieldCount FROM " & TableName & " where " & ParaSQL, Sqlconn)
        Sqlcmd.Connection.Open()
        Try
            Return Sqlcmd.ExecuteScalar()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' ISNULL turns the sum of zero rows into 0. The conversion to Integer rounds any fractional
    ''' sum, and a sum beyond Integer range throws inside the Try and is rewrapped.
    ''' </summary>
    Public Function GetFieldSumByInt(ByVal TableName As String, ByVal FieldName As String, ByVal ParaSQL As String) As Integer
        Dim strsql As String = "SELECT isnull(sum(" & FieldName & "),0) AS CountNumber FROM " & TableName & " where " & ParaSQL
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlcmd As New SqlCommand(strsql, Sqlconn)
        Sqlcmd.Connection.Open()
        Try
            Return Sqlcmd.ExecuteScalar()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Decimal version, so fractional sums come back exactly.
    ''' </summary>
    Public Function GetFieldSumByDec(ByVal TableName As String, ByVal FieldName As String, ByVal ParaSQL As String) As Decimal
        Dim strsql As String = "SELECT isnull(sum(" & FieldName & "),0) AS CountNumber FROM " & TableName & " where " & ParaSQL
        Dim Sqlconn As New SqlConnection(ConnString)
        Dim Sqlcmd As New SqlCommand(strsql, Sqlconn)
        Sqlcmd.Connection.Open()
        Try
            Return Sqlcmd.ExecuteScalar()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            Sqlcmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Replaces a leading prefix in every row that starts with it. For ParaWord "ab" and NewWord
    ''' "xy-", the value "abcd" becomes 'xy-' + right(value, len(value) - 2), which is "xy-cd". The
    ''' Len check keeps right() from receiving a negative length, and single quotes are doubled so
    ''' both words stay inside their SQL literals.
    ''' </summary>
    Public Function ChgFieldByLeftWord(ByVal TableName As String, ByVal FieldName As String, ByVal ParaWord As String, ByVal NewWord As String) As Integer
        ' ChgFieldByLeftWord("City_Code", "ProvinceName", "重庆", "重庆市")
        '                                '左边重庆字，改为重庆市，
        Try
            ' The statement runs through UpdateBySQL, so the return value is the affected-row
            ' count, and its NotSupportedException is wrapped once more here.
            Return UpdateBySQL(TableName, _
                               FieldName & "='" & Replace(NewWord, "'", "''") & "'+" & "right(" & FieldName & ",len(" & FieldName & ")-" & Len(ParaWord) & ")", _
                               "Len(" & FieldName & ")>=" & Len(ParaWord) & " and " & "left(" & FieldName & "," & Len(ParaWord) & ")='" & Replace(ParaWord, "'", "''") & "'")
        Catch e As Exception
            Throw New System.NotSupportedException(e.Message)
        End Try
    End Function


    '功能：添加记录
    Public Function InsertRowRt(ByVal TableName As String, ByVal Fields As ArrayList, ByVal Values As ArrayList) As Integer

        ' Fields and Values are parallel lists: the name at index i pairs with the value at index
        ' i, which is bound as @value(i+1). For Fields {"A","B"} the text becomes "insert into [T]
        ' ([A],[B]) values(@value1,@value2)". Fields needs at least one entry and Values at least
        ' as many; either violation throws before the Try and is not rewrapped.
        Dim objConn As New SqlConnection(SQLConn.ConnString)
        Dim sqlstr As String
        sqlstr = "insert into [" & TableName & "] (" & "[" & Fields(0) & "]"
        Dim i As Integer
        For i = 1 To Fields.Count - 1
            sqlstr = sqlstr & ",[" & Fields(i) & "]"
        Next
        sqlstr = sqlstr & ") values(@value1"
        For i = 1 To Fields.Count - 1
            sqlstr = sqlstr & ",@value" & CStr(i + 1)
        Next
        sqlstr = sqlstr & ")"

        Dim objcmd As New SqlCommand(sqlstr, objConn)

        For i = 0 To Fields.Count - 1
            objcmd.Parameters.Add("@value" & CStr(i + 1), Values(i))
        Next
        Try
            objConn.Open()
            ' The identity query shares the insert's batch and scope, so the scalar is this
            ' insert's identity converted to Integer. A table without an identity column yields
            ' NULL, and that conversion then fails.
            objcmd.CommandText &= "; select SCOPE_IDENTITY()"
            Return objcmd.ExecuteScalar()
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            ' The connection is closed only if the open succeeded.
            If objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If
            objcmd.Dispose()
            objConn.Dispose()
            objcmd = Nothing
            objConn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Performs the same parallel-list insert as InsertRowRt without fetching the identity. It
    ''' differs from the paired InsertRow by taking names and values in separate lists with
    ''' consecutive parameter numbers.
    ''' </summary>
    Public Function InsertRow(ByVal TableName As String, ByVal Fields As ArrayList, ByVal Values As ArrayList) As Boolean
        Dim objConn As New SqlConnection(SQLConn.ConnString)
        Dim sqlstr As String
        sqlstr = "insert into [" & TableName & "] (" & "[" & Fields(0) & "]"
        Dim i As Integer
        For i = 1 To Fields.Count - 1
            sqlstr = sqlstr & ",[" & Fields(i) & "]"
        Next
        sqlstr = sqlstr & ") values(@value1"
        For i = 1 To Fields.Count - 1
            sqlstr = sqlstr & ",@value" & CStr(i + 1)
        Next
        sqlstr = sqlstr & ")"

        Dim objcmd As New SqlCommand(sqlstr, objConn)

        For i = 0 To Fields.Count - 1
            objcmd.Parameters.Add("@value" & CStr(i + 1), Values(i))
        Next
        Try
            objConn.Open()
            objcmd.ExecuteNonQuery()
            Return True
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            objConn.Close()
            objcmd.Dispose()
            objConn.Dispose()
            objcmd = Nothing
            objConn = Nothing
        End Try
    End Function


    Public Function UpdateRow(ByVal TableName As String, ByVal Fields As ArrayList, ByVal Values As ArrayList, ByVal Where As String) As Boolean
        Dim objConn As New SqlConnection(SQLConn.ConnString)
        Dim sqlstr As String
        sqlstr = "update [" & TableName & "] set " & "[" & Fields(0) & "]=@value1"
        Dim i As Integer
        For i = 1 To Fields.Count - 1
            sqlstr = sqlstr & ",[" & Fields(i) & "]=@value" & CStr(i + 1)
        Next
        If Where <> "" Then sqlstr = sqlstr & " where " & Where
        Debug.WriteLine(sqlstr)
        Dim objcmd As New SqlCommand(sqlstr, objConn)
        For i = 0 To Fields.Count - 1
            objcmd.Parameters.Add("@value" & CStr(i + 1), Values(i))
        Next
        Try
            objConn.Open()
            objcmd.ExecuteNonQuery()
            Return True
        Catch e As System.Exception
            Throw New System.NotSupportedException(e.Message)
        Finally
            objConn.Close()
            objcmd.Dispose()
            objConn.Dispose()
            objcmd = Nothing
            objConn = Nothing
        End Try
    End Function


End Module
