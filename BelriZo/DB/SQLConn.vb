Imports System.Data.SqlClient
Namespace DB
''' <summary>
''' Apart from GetDataAdapter, every helper here opens its own SqlConnection from GetConn, runs one
''' statement and closes it in Finally, so calls share no connection or transaction. Table, field,
''' condition and SET arguments are placed into the SQL text as given. Only values sent through @
''' parameters are bound, and a string value of Nothing is bound as an empty string. Most helpers
''' rethrow errors as NotSupportedException carrying only the original message, so the original
''' exception type is not passed on.
''' </summary>
Public Module SQLConn
#Region "查找"

    '得到一个整数返回取第一个记录的指定字段当ParaName是字符型
    Public Function GetIntByStr(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Integer = 0
        ' FieldName, TableName and ParaName become part of the SQL text as identifiers. Top 1 has
        ' no ORDER BY, so when several rows match, the server picks which one is read.
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=@ParaValue"
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        ' Open runs before the Try, so a connection failure reaches the caller as the original
        ' exception, not wrapped. The same holds in every helper that opens the connection before
        ' its Try.
        Conn.Open()
        Try
            ' A DBNull field gives 0. When no row matches, ExecuteScalar returns Nothing, IIf
            ' passes it through, and the Integer assignment turns it into 0 too. A value that
            ' cannot convert to Integer fails inside the Try and comes back as
            ' NotSupportedException.
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), 0, Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
 
    ''' <summary>
    ''' Runs queryString exactly as given and reads only the first column of the first row. Both
    ''' DBNull and an empty result give 0, so 0 cannot tell "no row" apart from a stored zero.
    ''' </summary>
    Public Function GetIntBySQL(ByVal queryString As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As New SqlCommand(queryString, Conn)
        Dim Result As Integer = 0
        Dim Value As Object
        Conn.Open()
        Try
            Value = Cmd.ExecuteScalar()
            Result = IIf(IsDBNull(Value), 0, Value)
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function

    '得到一个整数返回取第一个记录的指定字段当ParaName是整数型
    Public Function GetIntByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Integer = 0
        ' ParaValue is written into the text as a number rather than bound. For example, ParaName
        ' "ID" with 5 gives "where  ID=5".
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=" & ParaValue & ""
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), 0, Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function

    Public Function GetRecordCount(ByVal TableName As String, Optional ByVal Where As String = "") As Long
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim Result As Long
        Conn.Open()
        ' An empty Where leaves out the clause and counts every row. Otherwise the text follows "
        ' where ", so table "T" with Where "Age>30" gives "select count(*) from T where Age>30".
        ' COUNT never returns NULL, so no DBNull check is needed.
        Cmd = New SqlCommand("select count(*) from " & TableName & "" & IIf(Where <> "", " where " & Where, ""), Conn)
        Try
            Result = Cmd.ExecuteScalar()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    Public Function GetStrByStr(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As String
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As String = ""
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=@ParaValue"
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        Conn.Open()
        Try
            ' DBNull gives an empty string. With no matching row the Nothing from ExecuteScalar
            ' also ends up as an empty string after Trim, so callers cannot tell a missing row
            ' from an empty field.
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), "", Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集
        Return Trim(Result)
    End Function

    Public Function GetStrBySQL(ByVal queryString As String) As String
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As New SqlCommand(queryString, Conn)
        Dim Result As String = ""
        Dim Value As Object
        Conn.Open()
        Try
            Value = Cmd.ExecuteScalar()
            ' Same conventions as GetStrByStr: DBNull and no row both return an empty string, and
            ' leading and trailing spaces are removed before returning.
            Result = IIf(IsDBNull(Value), "", Value)
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集
        Return Trim(Result)
    End Function

    Public Function GetStrByWhere(ByVal FieldName As String, ByVal TableName As String, ByVal Where As String) As String
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As String = ""
        ' Where is required and added after " where " exactly as given. An empty Where leaves a
        ' bare WHERE, and the server rejects the statement.
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where " & Where
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), "", Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集 
        Return Trim(Result)
    End Function
    '当字段名是字符型。条件名是整数类型时：
    Public Function GetStrByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As String
        '得到一个字符串返回取第一个记录的指定字段当ParaName是数字
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As String = ""
        ' Same as GetStrByStr except that ParaValue is written into the text as a number instead
        ' of being bound.
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=" & ParaValue & ""
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), "", Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集
        Return Trim(Result)       'trim是去掉左右空格
    End Function
    '当字段名是布尔型。ParaName是字符型
    Public Function GetBitByStr(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As Boolean
        '得到一个bit字段的值，为1或者0）返回取第一个记录的指定字段当ParaName是字符型
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Boolean = False
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=@ParaValue"
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        Conn.Open()
        Try
            ' A bit column arrives as Boolean. DBNull and no row both give False, so False does
            ' not prove that a row exists.
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), False, Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function

    '当字段名是布尔型。ParaName是整数型
    Public Function GetBitByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As Boolean
        '得到一个bit字段的值，为1或者0）返回取第一个记录的指定字段当ParaName是整数型
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Boolean = False
        ' Same as GetBitByStr except that ParaValue is written into the text as a number.
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=" & ParaValue & ""
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), False, Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function

    '当字段名是时间的。条件名是整数类型时：
    Public Function GetDateByInt(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As Date
        '得到一个日期返回取第一个记录的指定字段当ParaName是整数是
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Date
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=" & ParaValue & ""
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            ' DBNull gives a date one hundred years before the current clock time, computed on
            ' every call. When no row matches, the Nothing from ExecuteScalar becomes Date's
            ' default value (1/1/0001) instead, so the two cases return different sentinels.
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), DateAdd(DateInterval.Year, -100, Date.Now), Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集
        Return Result
    End Function

    '当字段名是时间的。条件名是字符串类型时：
    Public Function GetDateByStr(ByVal FieldName As String, ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As Date
        '得到一个日期返回取第一个记录的指定字段当ParaName是字符串
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Date
        SQL_Exec = "select Top 1 " & FieldName & " from " + TableName + " where  " & ParaName & "=@ParaValue"
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        Conn.Open()
        Try
            ' Same sentinels as GetDateByInt: DBNull gives the current time minus one hundred
            ' years, and no row gives the default Date.
            Result = IIf(IsDBNull(Cmd.ExecuteScalar()), DateAdd(DateInterval.Year, -100, Date.Now), Cmd.ExecuteScalar())
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集
        Return Result
    End Function

    Public Function GetMaxField(ByVal TableName As String, ByVal FieldName As String) As Integer
        '查询出数据里面最大字段值
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim Result As Integer
        Dim SQL_Exec As String
        ' MAX over an empty table or an all-NULL column yields NULL, which becomes 0. A fractional
        ' maximum is rounded when converted to Integer; for example, 2.5 becomes 2 under banker's
        ' rounding.
        SQL_Exec = "SELECT MAX(" & FieldName & ") AS MaxField FROM  " & TableName
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Result = 0
        Conn.Open()
        Try
            Result = IIf(IsDBNull(Cmd.ExecuteScalar), 0, Cmd.ExecuteScalar)
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    Public Function GetMinField(ByVal TableName As String, ByVal FieldName As String) As Integer
        '查询出数据里面最小字段值
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim Result As Integer
        Dim SQL_Exec As String
        ' ExecuteScalar reads only the first column, so the column alias has no effect on the
        ' result. Empty input gives 0, as in GetMaxField.
        SQL_Exec = "SELECT Min(" & FieldName & ") AS MaxField FROM  " & TableName
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Result = 0
        Conn.Open()
        Try
            Result = IIf(IsDBNull(Cmd.ExecuteScalar), 0, Cmd.ExecuteScalar)
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    Public Function GetFieldCount(ByVal TableName As String, ByVal ParaSQL As String) As Integer
        '查出所给SQL的记录数
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim Result As Integer
        Dim SQL_Exec As String
        ' ParaSQL is required because " where " is always present. Pass a condition such as "1=1"
        ' to count every row.
        SQL_Exec = "SELECT COUNT(*) AS FieldCount FROM " & TableName & " where " & ParaSQL
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = Cmd.ExecuteScalar
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    Public Function GetFieldSumByInt(ByVal TableName As String, ByVal FieldName As String, ByVal ParaSQL As String) As Integer
        '查询出数据里面字段值的合计
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim Result As Integer
        Dim SQL_Exec As String
        ' isnull(...,0) turns an empty match into 0 instead of NULL, so the direct conversion
        ' needs no DBNull check. A fractional sum is rounded when converted to Integer, and a sum
        ' beyond Integer range overflows inside the Try and comes back as NotSupportedException.
        SQL_Exec = "SELECT isnull(sum(" & FieldName & "),0) AS CountNumber FROM " & TableName & " where " & ParaSQL
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = Cmd.ExecuteScalar
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    Public Function GetFieldSumByDec(ByVal TableName As String, ByVal FieldName As String, ByVal ParaSQL As String) As Decimal
        '查询出数据里面字段值的合计
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim Result As Decimal
        Dim SQL_Exec As String
        ' Builds the same query as GetFieldSumByInt but keeps the result as Decimal, so fractions
        ' survive; for example, 1.25 and 2.5 sum to 3.75.
        SQL_Exec = "SELECT isnull(sum(" & FieldName & "),0) AS CountNumber FROM " & TableName & " where " & ParaSQL
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = Cmd.ExecuteScalar
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    Public Function ChgFieldByLeftWord(ByVal TableName As String, ByVal FieldName As String, ByVal ParaWord As String, ByVal NewWord As String) As Integer
        Dim Result As Integer 'Len()>=1 and left()='|' 
        Dim Conn As New SqlConnection(GetConn)
        ' Replaces the leading ParaWord with NewWord on every row whose value starts with it. Only
        ' the prefix length is written in as a number. For example, ParaWord "ab", NewWord "xy"
        ' and value "abcd" pass len>=2 and left(...,2)='ab', and become 'xy'+right('abcd',4-2) =
        ' 'xycd'. An empty or Nothing ParaWord has length 0, so every non-null value matches and
        ' NewWord is simply put in front.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & FieldName & "=@NewWord+right(" & FieldName & ",len(" & FieldName & ")-" & Len(ParaWord) & ") WHERE Len(" & FieldName & ")>=" & Len(ParaWord) & " and left(" & FieldName & "," & Len(ParaWord) & ")=@ParaWord"
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@NewWord", If(NewWord, ""))
        Cmd.Parameters.AddWithValue("@ParaWord", If(ParaWord, ""))
        Try
            ' Open sits inside the Try here, so connection failures are also wrapped as
            ' NotSupportedException. The result is the number of rows changed.
            Conn.Open()
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

#End Region

#Region "删除"
    '当条件时整数的时候
    Public Function DelByInt(ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As Integer) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Integer = 0
        ' ParaValue is written in as a number. Returns the number of deleted rows, which is 0 when
        ' nothing matches.
        SQL_Exec = "DELETE FROM " + TableName + " WHERE " + ParaName + " =" & ParaValue
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    '当条件是字符串的时候
    Public Function DelByStr(ByVal TableName As String, ByVal ParaName As String, ByVal ParaValue As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Integer = 0
        ' ParaValue is bound, so Nothing becomes an empty string. It then matches rows holding an
        ' empty string, never NULL rows, since "=" is never true for NULL.
        SQL_Exec = "DELETE FROM " + TableName + " WHERE " + ParaName + "=@ParaValue"
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

    Public Function DelBySQL(ByVal StrSQL As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Cmd As SqlCommand
        Dim SQL_Exec As String
        Dim Result As Integer = 0
        ' Runs StrSQL exactly as given, whatever statement it is. It returns ExecuteNonQuery's
        ' affected-row count, which is -1 for statements that report no count.
        SQL_Exec = StrSQL
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return Result
    End Function

#End Region

#Region "修改"
    ''' <summary>
    ''' 修改一个二进制字段的值，如：UpdateBitBySQL("Brisato_Channel","NewsST",true/false,"ChannelID = 5")
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <param name="DataFieldName"></param>
    ''' <param name="DataFieldValue">True or False</param>
    ''' <param name="ParaSQL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateBitBySQL(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Boolean, ByVal ParaSQL As String) As String
        Dim Conn As New SqlConnection(GetConn)
        Dim Result As String 'Len()>=1 and left()='|' 
        Dim SQL_Exec As String
        ' True is written as 1 and False as 0. This helper reports failure through its return
        ' value instead of throwing: an empty string on success, otherwise the exception message.
        ' A failure in Open, which runs before the Try, still throws.
        SQL_Exec = "UPDATE " & TableName & " SET " & DataFieldName & " = " & IIf(DataFieldValue, 1, 0) & " WHERE " & ParaSQL
        Dim Cmd As SqlCommand
        Cmd = New SqlCommand(SQL_Exec, Conn)
        Conn.Open()
        Try
            Cmd.ExecuteNonQuery()
            Result = ""
        Catch ex As Exception
            Result = ex.Message
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
    '字符型
    Public Function UpdateStrByInt(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As String, ByVal Para As String, ByVal ParaValue As Integer) As Integer
        Dim Conn As New SqlConnection(GetConn)
        ' Binds the new string value. The row condition compares Para with ParaValue written in as
        ' a number, and the result is the affected-row count.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & DataFieldName & " = @DataFieldValue WHERE " & Para & " = " & ParaValue
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@DataFieldValue", If(DataFieldValue, ""))
        Dim Result As Integer = 0
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
    '字符型
    Public Function UpdateStrByStr(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As String, ByVal Para As String, ByVal ParaValue As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        ' Both the new value and the condition value are bound, and each turns Nothing into an
        ' empty string.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & DataFieldName & " = @DataFieldValue WHERE " & Para & " = @ParaValue"
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@DataFieldValue", If(DataFieldValue, ""))
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        Dim Result As Integer = 0
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
    '整数型
    Public Function UpdateIntByInt(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Integer, ByVal Para As String, ByVal ParaValue As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        ' DataFieldValue is written in as an integer literal, while ParaValue is a string bound as
        ' @ParaValue. The resulting statement is the same as UpdateIntByStr's. When Para is a
        ' numeric column, SQL Server converts the bound string for the comparison.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & DataFieldName & " = " & DataFieldValue & " WHERE " & Para & " = @ParaValue"
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        Dim Result As Integer = 0
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
    '整数型
    Public Function UpdateIntByStr(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Integer, ByVal Para As String, ByVal ParaValue As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        ' Same statement as UpdateIntByInt: the integer is written into the text and the condition
        ' value is bound.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & DataFieldName & " = " & DataFieldValue & " WHERE " & Para & " = @ParaValue"
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@ParaValue", If(ParaValue, ""))
        Dim Result As Integer = 0
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
    '整数型
    Public Function UpdateIntBySQL(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As Integer, ByVal ParaSQL As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        ' Both the integer and ParaSQL go into the text as given. ParaSQL is required because "
        ' WHERE " is always present.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & DataFieldName & " = " & DataFieldValue & " WHERE " & ParaSQL
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Dim Result As Integer = 0
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
    '字符型
    Public Function UpdateStrBySQL(ByVal TableName As String, ByVal DataFieldName As String, ByVal DataFieldValue As String, ByVal ParaSQL As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        ' Only the new value is bound. The condition ParaSQL is used exactly as given.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & DataFieldName & " = @DataFieldValue WHERE " & ParaSQL
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Cmd.Parameters.AddWithValue("@DataFieldValue", If(DataFieldValue, ""))
        Dim Result As Integer = 0
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function

    Public Function UpdateBySQL(ByVal TableName As String, ByVal SetSQL As String, ByVal ParaSQL As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        ' SetSQL is a complete assignment list, such as "A = 1, B = 2", placed after SET
        ' unchanged. Returns the affected-row count.
        Dim SQL_Exec As String = "UPDATE " & TableName & " SET " & SetSQL & " WHERE " & ParaSQL
        Dim Cmd As New SqlCommand(SQL_Exec, Conn)
        Dim Result As Integer = 0
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        '返回记录集    
        Return Result
    End Function
#End Region

#Region "其它操作"
    '返回查询到的多条记录
    Public Function GetDataTableByFormat(vRecordNumber As Integer, ItemSQL As String, TableName As String, ParaSQL As String) As DataTable
        Dim Conn As SqlConnection
        Dim SuperCmd As SqlCommand
        Dim SuperSQL As String
        Dim SuperDA As SqlDataAdapter
        Dim SuperDs As DataSet
        Dim SuperDt As DataTable

        Dim vRecordNumberSQL As String
        ' 0 means no row limit. Any other value adds a TOP clause, so 10 gives "SELECT TOP 10 "
        ' followed by ItemSQL as the column list.
        If vRecordNumber = 0 Then
            vRecordNumberSQL = ""
        Else
            vRecordNumberSQL = "TOP " + CStr(vRecordNumber)
        End If

        Conn = New SqlConnection(GetConn)
        SuperSQL = "SELECT " & vRecordNumberSQL & " " & ItemSQL & " FROM " + TableName + " where " + ParaSQL
        SuperCmd = New SqlCommand(SuperSQL, Conn)
        SuperDA = New SqlDataAdapter(SuperCmd)
        SuperDs = New DataSet()
        Try
            ' Fill opens the closed connection itself and closes it afterward, so no Open call is
            ' made. Tables(0) is the first result set, and a statement that returns none fails
            ' here and is wrapped.
            SuperDA.Fill(SuperDs)
            SuperDt = SuperDs.Tables(0)
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try

        Return SuperDt
    End Function

    Public Function GetDataTableBySQL(ByVal SuperSQL As String) As DataTable
        Dim Conn As New SqlConnection(GetConn)
        Dim SuperDA As New SqlDataAdapter(SuperSQL, Conn)
        Dim SuperDS As New DataSet()
        Try
            SuperDA.Fill(SuperDS)
            ' Returning inside the Try still runs the Finally block. Clearing the local variables
            ' there does not affect the table already returned.
            Return SuperDS.Tables(0)
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
            Conn = Nothing
            SuperDA = Nothing
        End Try
    End Function

    Public Function GetDataTableByCmd(ByVal Cmd As SqlCommand) As DataTable
        Dim Conn As New SqlConnection(GetConn)
        ' The caller's command is pointed at a new connection, replacing any it had, and runs with
        ' the parameters the caller set. After the call it still refers to that closed connection.
        Cmd.Connection = Conn
        Dim SuperDA As New SqlDataAdapter(Cmd)
        Dim SuperDS As New DataSet()
        Try
            SuperDA.Fill(SuperDS)
            Return SuperDS.Tables(0)
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
            Conn = Nothing
            SuperDA = Nothing
        End Try
    End Function

    Public Function ExecuteNoQueryBySQL(ByVal SQL As String) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim SuperCmd As SqlCommand
        Dim SuperSQL As String
        Dim SuperResult As Integer

        ' Same effect as DelBySQL: runs SQL exactly as given and returns the affected-row count.
        SuperSQL = SQL
        SuperCmd = New SqlCommand(SuperSQL, Conn)
        SuperResult = 0
        Conn.Open()
        Try
            SuperResult = SuperCmd.ExecuteNonQuery
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try
        Return SuperResult
    End Function


    Public Function GetDataAdapter(ByVal Cmd As SqlCommand) As SqlDataAdapter
        Dim Conn As New SqlConnection(GetConn)
        ' The connection is attached but neither opened nor closed here. Fill or Update on the
        ' returned adapter opens and closes it, and the caller keeps the adapter, the command and
        ' the connection.
        Cmd.Connection = Conn
        Dim SuperDA As New SqlDataAdapter(Cmd)
        Return SuperDA
    End Function

    Public Function GetIdByExcuteCmd(ByVal Cmd As SqlCommand) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Result As Integer = 0
        Cmd.Connection = Conn
        Conn.Open()
        Try
            ' The first column of the first row is converted to Integer. No row gives 0, while a
            ' DBNull value fails conversion and comes back as NotSupportedException.
            Result = Cmd.ExecuteScalar()
        Catch ex As Exception
            Throw (New NotSupportedException(ex.Message))
        Finally
            Conn.Close()
        End Try

        Return Result
    End Function

    Public Function ExecuteCmd(ByVal Cmd As SqlCommand) As Integer
        Dim Conn As New SqlConnection(GetConn)
        Dim Result As Integer = 0
        Cmd.Connection = Conn
        Conn.Open()
        Try
            Result = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' This helper wraps failures in a plain Exception, so code that catches
            ' NotSupportedException from the other helpers will not catch errors raised here.
            Throw (New Exception(ex.Message))
        Finally
            Conn.Close()
        End Try

        Return Result
    End Function
#End Region

#Region "获取数据库连接"
    Private Function GetConn() As String
        ' Every helper reads the appSettings key "connString" again on each call. A missing key
        ' yields Nothing, and the connection then cannot be opened.
        Dim ConnString As String = System.Configuration.ConfigurationSettings.AppSettings("connString")
        Return ConnString
    End Function
#End Region

End Module
End Namespace
