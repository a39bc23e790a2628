''' <summary>
''' Turns query results into objects.
''' </summary>
Public Class Data

    ''' <summary>
    ''' One T a row: each column fills the writable property of the same name (in any case),
    ''' converted to its type. Columns without a property and empty values are passed over.
    ''' </summary>
    Public Shared Function DataTableToList(Of T As New)(dt As DataTable) As List(Of T)
        Dim result As New List(Of T)
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase
        For Each row As DataRow In dt.Rows
            Dim item As New T()
            For Each column As DataColumn In dt.Columns
                Dim prop As Reflection.PropertyInfo = GetType(T).GetProperty(column.ColumnName, flags)
                If prop Is Nothing OrElse Not prop.CanWrite OrElse row.IsNull(column) Then Continue For
                prop.SetValue(item, Convert.ChangeType(row(column), prop.PropertyType, Globalization.CultureInfo.InvariantCulture))
            Next
            result.Add(item)
        Next
        Return result
    End Function

End Class
