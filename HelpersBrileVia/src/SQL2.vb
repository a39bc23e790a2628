''' <summary>
''' The data layer. The host's configuration names the database: appSettings "DbType" holds
''' MySQL, OleDB or SQLite, and the connectionStrings entry of that name holds the connection
''' string and the invariant name of its ADO.NET provider, registered with DbProviderFactories.
''' Values go into the SQL as parameters @p0, @p1, ... in order; SQL that a caller builds runs
''' as it is.
''' </summary>
Partial Public Class SQL2

    Public Enum dbTypes
        MySQL
        OleDB
        SQLite
    End Enum

    Public Enum OrderBY
        ASC
        DESC
    End Enum

    ''' <summary>
    ''' A column's name and the value to write into it.
    ''' </summary>
    Public Class FieldValue
        Public Property Name As String
        Public Property Value As Object

        Public Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    Public Shared Function GetDbType() As dbTypes
        Return [Enum].Parse(GetType(dbTypes), ConfigurationManager.AppSettings("DbType"), True)
    End Function

    ''' <summary>
    ''' Opens a connection to the configured database, runs the SQL with the values as
    ''' parameters through work, and closes the connection.
    ''' </summary>
    Private Shared Function Run(Of T)(sql As String, values As IList, work As Func(Of DbProviderFactory, DbCommand, T)) As T
        Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(GetDbType().ToString())
        Dim factory As DbProviderFactory = DbProviderFactories.GetFactory(setting.ProviderName)
        Using connection As DbConnection = factory.CreateConnection()
            connection.ConnectionString = setting.ConnectionString
            connection.Open()
            Using command As DbCommand = connection.CreateCommand()
                command.CommandText = sql
                For i As Integer = 0 To values.Count - 1
                    Dim parameter As DbParameter = command.CreateParameter()
                    parameter.ParameterName = "@p" & i
                    parameter.Value = If(values(i), DBNull.Value)
                    command.Parameters.Add(parameter)
                Next
                Return work(factory, command)
            End Using
        End Using
    End Function

    Private Shared Function Table(sql As String, ParamArray values() As Object) As DataTable
        Return Run(sql, values, Function(factory, command)
                                    Dim dt As New DataTable()
                                    Using adapter As DbDataAdapter = factory.CreateDataAdapter()
                                        adapter.SelectCommand = command
                                        adapter.Fill(dt)
                                    End Using
                                    Return dt
                                End Function)
    End Function

    Private Shared Function Scalar(sql As String, ParamArray values() As Object) As Object
        Return Run(sql, values, Function(factory, command) command.ExecuteScalar())
    End Function

    Private Shared Function Execute(sql As String, ParamArray values() As Object) As Integer
        Return Run(sql, values, Function(factory, command) command.ExecuteNonQuery())
    End Function

    Private Shared Function Where(filter As String) As String
        Return If(filter > "", " WHERE " & filter, "")
    End Function

    ''' <summary>
    ''' Every column of the rows that pass filter, sorted by the ORDER BY text order ("" for
    ''' neither).
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(tableName As String, filter As String, order As String) As DataTable
        Return Table(SelectSql(tableName, "*", filter, order, 0))
    End Function

    ''' <summary>
    ''' The fields of the rows that pass filter, sorted by orderField ("" for none) in direction,
    ''' at most limit rows (0 for all).
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(tableName As String, fields As String, orderField As String, direction As OrderBY, filter As String, limit As Integer) As DataTable
        Dim order As String = If(orderField > "", orderField & " " & direction.ToString(), "")
        Return Table(SelectSql(tableName, fields, filter, order, limit))
    End Function

    ''' <summary>
    ''' Access takes the limit as TOP n after SELECT, MySQL and SQLite as LIMIT n at the end.
    ''' </summary>
    Private Shared Function SelectSql(tableName As String, fields As String, filter As String, order As String, limit As Integer) As String
        Dim top As String = "", tail As String = ""
        If limit > 0 Then
            If GetDbType() = dbTypes.OleDB Then top = "TOP " & limit & " " Else tail = " LIMIT " & limit
        End If
        Return String.Format("SELECT {0}{1} FROM {2}{3}{4}{5}", top, fields, tableName, Where(filter), If(order > "", " ORDER BY " & order, ""), tail)
    End Function

    Public Shared Function SELECT_COUNT_FROM_TABLE(tableName As String, filter As String) As Integer
        Return CInt(Scalar(String.Format("SELECT COUNT(*) FROM {0}{1}", tableName, Where(filter))))
    End Function

    ''' <summary>
    ''' The field of the first row that passes filter, as valueType; Nothing when no row passes
    ''' or the value is empty.
    ''' </summary>
    Public Shared Function SELECT_SCALAR_FROM_TABLE(tableName As String, field As String, filter As String, valueType As Type) As Object
        Dim value As Object = Scalar(String.Format("SELECT {0} FROM {1}{2}", field, tableName, Where(filter)))
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Return Convert.ChangeType(value, valueType)
    End Function

    Public Shared Function GetDataTable(sql As Text.StringBuilder) As DataTable
        Return Table(sql.ToString())
    End Function

    ''' <summary>
    ''' The first row of the result, or Nothing when there is none.
    ''' </summary>
    Public Shared Function GetDataRow(sql As String) As DataRow
        Dim dt As DataTable = Table(sql)
        Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
    End Function

    Public Shared Function GetScalar(sql As Text.StringBuilder) As Object
        Return Scalar(sql.ToString())
    End Function

    ''' <summary>
    ''' Runs the statement; an error is thrown to the caller. True once it has run.
    ''' </summary>
    Public Shared Function ExecuteCommand(sql As String) As Boolean
        Execute(sql)
        Return True
    End Function

    Public Shared Function ExecuteCommand(sql As Text.StringBuilder) As Boolean
        Return ExecuteCommand(sql.ToString())
    End Function

    Public Shared Function DELETE_FROM_TABLE(tableName As String, filter As Text.StringBuilder) As Boolean
        Return ExecuteCommand(String.Format("DELETE FROM {0}{1}", tableName, Where(filter.ToString())))
    End Function

    ''' <summary>
    ''' Writes the FieldValues as the row whose keyField is keyValue. With insert True it inserts
    ''' the row; otherwise it updates that row, or inserts it where there is none yet. The key goes
    ''' in with the values unless they hold it already. False where the database refused.
    ''' </summary>
    Public Shared Function SaveRow(tableName As String, fieldValues As IEnumerable, keyField As String, keyValue As Object, insert As Boolean) As Boolean
        Dim names As New List(Of String), values As New List(Of Object)
        For Each field As FieldValue In fieldValues
            names.Add(field.Name)
            values.Add(field.Value)
        Next
        Try
            If Not insert AndAlso CInt(Scalar(String.Format("SELECT COUNT(*) FROM {0} WHERE {1}=@p0", tableName, keyField), keyValue)) > 0 Then
                Dim assignments As IEnumerable(Of String) = names.Select(Function(name, i) name & "=@p" & i)
                values.Add(keyValue)
                Execute(String.Format("UPDATE {0} SET {1} WHERE {2}=@p{3}", tableName, String.Join(", ", assignments), keyField, names.Count), values.ToArray())
            Else
                If Not names.Contains(keyField, StringComparer.OrdinalIgnoreCase) Then
                    names.Add(keyField)
                    values.Add(keyValue)
                End If
                Dim parameters As IEnumerable(Of String) = names.Select(Function(name, i) "@p" & i)
                Execute(String.Format("INSERT INTO {0} ({1}) VALUES ({2})", tableName, String.Join(", ", names), String.Join(", ", parameters)), values.ToArray())
            End If
            Return True
        Catch ex As DbException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts each row, a list of FieldValues, under a new key of keyType made from a GUID of
    ''' keyLength hex digits (0 for all 32). False where the database refused a row.
    ''' </summary>
    Public Shared Function SaveMultiRow(tableName As String, rows As IEnumerable, keyField As String, keyType As Type, keyLength As Integer) As Boolean
        Dim saved As Boolean = True
        For Each row As IEnumerable In rows
            Dim key As Object = Convert.ChangeType(Common.NewGUID(keyLength), keyType)
            saved = SaveRow(tableName, row, keyField, key, True) And saved
        Next
        Return saved
    End Function

End Class
