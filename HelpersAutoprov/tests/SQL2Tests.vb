''' <summary>
''' Checks SaveRow's update-or-insert by key, and SELECT_FROM_TABLE's sort and limit, on
''' ninja_schemes.
''' </summary>
Public Class SQL2Tests

    <Fact>
    Public Sub SaveRowUpdatesByKeyInsertsAMissingRowAndRefusesADuplicateInsert()
        EmptyDatabase()
        CheckDbTables(False, False)
        Dim first As New List(Of SQL2.FieldValue) From {New SQL2.FieldValue("Description", "first")}
        Assert.True(SQL2.SaveRow("ninja_schemes", first, "GUID", "S1", False))
        ' S1 now exists, so COUNT is 1 and this call runs an UPDATE of Description.
        Assert.True(SQL2.SaveRow("ninja_schemes", {New SQL2.FieldValue("Description", "second")}, "GUID", "S1", False))
        ' With insert True the count is skipped, and the duplicate S1 insert is expected to come
        ' back as False.
        Assert.False(SQL2.SaveRow("ninja_schemes", first, "GUID", "S1", True))
        Assert.Equal({"S1 second"}, Column("SELECT CONCAT_WS(' ', GUID, Description) FROM ninja_schemes"))
    End Sub

    <Fact>
    Public Sub SelectSortsAndLimits()
        EmptyDatabase()
        CheckDbTables(False, False)
        For Each guid As String In {"S2", "S3", "S1"}
            Insert("ninja_schemes", "GUID", guid)
        Next
        ' ORDER BY GUID DESC with limit 2 keeps S3 and S2 of the three rows.
        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE("ninja_schemes", "GUID", "GUID", SQL2.OrderBY.DESC, "", 2)
        Assert.Equal({"S3", "S2"}, dt.Rows.Cast(Of DataRow)().Select(Function(r) r("GUID")))
        Assert.Equal(3, SQL2.SELECT_FROM_TABLE("ninja_schemes", "GUID", "", SQL2.OrderBY.ASC, "", 0).Rows.Count)
    End Sub

End Class
