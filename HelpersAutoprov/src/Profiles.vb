Public Class Profiles

    ''' <summary>
    ''' One profile a scheme row, with the cleaned text of each params row of that scheme.
    ''' </summary>
    Public Shared Function GetAllProfiles(dtSchemes As DataTable, dtParams As DataTable) As List(Of AutoprovLibs.v2.Structures.AutoprovProfile)
        Dim result As New List(Of AutoprovLibs.v2.Structures.AutoprovProfile)
        For Each scheme As DataRow In dtSchemes.Rows
            Dim profile As New AutoprovLibs.v2.Structures.AutoprovProfile With {.SchemeGUID = scheme("GUID")}
            For Each param As DataRow In dtParams.Rows
                If param("SchemeGUID").Equals(scheme("GUID")) Then profile.Params.Add(Params.GetCleanParams(Convert.ToString(param("params")), False))
            Next
            result.Add(profile)
        Next
        Return result
    End Function

End Class
