Public Class DB

    ''' <summary>
    ''' The name in the database of a table of AutoprovConsts.dbTables, which is the member's name.
    ''' </summary>
    Public Shared Function GetTableName(table As String) As String
        Return table
    End Function

End Class
