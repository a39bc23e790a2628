''' <summary>
''' Checks the Queries.Sync reads and saves for the license code tables. Reads get rows stamped at
''' Stamp and one second later, and only the later row is expected back. Saves are checked for the
''' errors, inserts and updates they add to the counters passed in, and for which columns they
''' overwrite. The delete test checks that removing phone IDs also removes their logs.
''' </summary>
Public Class SyncTests

    ''' <summary>
    ''' A fixed time for every row and for the read cut-off, so reads can be checked against rows at
    ''' exactly this time and one second after.
    ''' </summary>
    Private Shared ReadOnly Stamp As New Date(2026, 1, 1, 12, 0, 0)

    <Fact>
    Public Sub ReadsGiveTheRowsStampedAfterTheTime()
        NewDatabase()
        ' Each of the five tables gets one row at Stamp and one a second later, and only the later
        ' row should count as after Stamp.
        For Each table As String In {"ninja_keys_license_codes", "ninja_keys_license_codes_params", "ninja_keys_license_codes_phoneids",
                                     "ninja_keys_license_codes_logs", "ninja_keys_license_codes_phoneids_deletes"}
            Insert(table, "GUID", "same", "RoboTimeStamp", Stamp)
            Insert(table, "GUID", "later", "RoboTimeStamp", Stamp.AddSeconds(1))
        Next
        ' Setting RoboTimeStamp to itself keeps the row's stamp at Stamp plus one second while the
        ' other columns change.
        SQL2.ExecuteCommand("UPDATE ninja_keys_license_codes SET LicenseKey='100', IsActive=1, Factor=1.5, RoboTimeStamp=RoboTimeStamp WHERE GUID='later'")
        SQL2.ExecuteCommand("UPDATE ninja_keys_license_codes_phoneids_deletes SET PhoneIdGUID='P1', LicenseKey=100 WHERE GUID='later'")

        Dim code As ninja_keys_license_codes = Assert.Single(Queries.Sync.GetLicenseCodes(Stamp))
        ' Factor is formatted with the invariant culture, so the expected text is 1.5 whatever the
        ' machine's culture.
        Assert.Equal({"later", "100", "True", "1.5", Stamp.AddSeconds(1).ToString()},
                     {code.GUID, code.LicenseKey, code.IsActive.ToString(), code.Factor.ToString(Globalization.CultureInfo.InvariantCulture), code.RoboTimeStamp.ToString()})
        Assert.Equal("later", Assert.Single(Queries.Sync.GetLicenseCodesParams(Stamp)).GUID)
        Assert.Equal("later", Assert.Single(Queries.Sync.GetLicenseCodesPhoneIDs(Stamp)).GUID)
        Assert.Equal("later", Assert.Single(Queries.Sync.GetLicenseCodesLogs(Stamp)).GUID)
        Dim delete As ninja_keys_license_codes_phoneids_deletes = Assert.Single(Queries.Sync.GetLicenseCodesPhoneIDsDeletes(Stamp))
        Assert.Equal("P1/100", delete.PhoneIdGUID & "/" & delete.LicenseKey)
    End Sub

    ''' <summary>
    ''' Builds a license code with every date at Stamp and a CustomerGUID derived from the GUID; for
    ''' example, c1 gives C-c1.
    ''' </summary>
    Private Shared Function Code(guid As String, key As String) As ninja_keys_license_codes
        Return New ninja_keys_license_codes With {.GUID = guid, .CustomerGUID = "C-" & guid, .LicenseKey = key, .IsActive = True,
            .RequestedOn = Stamp, .LicenseDate = Stamp, .ValidUntil = Stamp, .CreatedDate = Stamp, .ChangedDate = Stamp, .RoboTimeStamp = Stamp}
    End Function

    <Fact>
    Public Sub LicenceCodesAreSavedByGuidWithTheRequestColumnsWhenAsked()
        EmptyDatabase()
        CheckDbTables(True, False)
        Dim errors, inserts, updates As Integer
        ' Without the request columns in the table, the database refuses the rows.
        Queries.Sync.SaveLicenseCodes(True, {Code("c1", "100")}.ToList(), errors, inserts, updates)
        ' The refused row counts as one error and as neither an insert nor an update.
        Assert.Equal({1, 0, 0}, {errors, inserts, updates})

        NewDatabase()
        ' Only errors is reset, since inserts and updates are still zero from the refused save.
        errors = 0
        Queries.Sync.SaveLicenseCodes(True, {Code("c1", "100"), Code("c2", "200")}.ToList(), errors, inserts, updates)
        Dim changed As ninja_keys_license_codes = Code("c1", "101")
        changed.CustomerGUID = "other"
        Queries.Sync.SaveLicenseCodes(False, {changed}.ToList(), errors, inserts, updates)
        ' The two new rows and the changed one are expected as three updates with no inserts, so a
        ' row that was absent before still counts as updated.
        Assert.Equal({0, 0, 3}, {errors, inserts, updates})
        ' c1 takes the new key 101 but keeps C-c1, so the save with False is expected to leave
        ' CustomerGUID alone.
        Assert.Equal({"c1 C-c1 101 1", "c2 C-c2 200 1"},
                     Column("SELECT CONCAT_WS(' ', GUID, CustomerGUID, LicenseKey, IsActive) FROM ninja_keys_license_codes ORDER BY GUID"))
    End Sub

    <Fact>
    Public Sub ParamsPhoneIdsAndLogsAreInsertedOrUpdatedByGuid()
        NewDatabase()
        Insert("ninja_keys_license_codes_params", "GUID", "old", "Params", "before")
        Insert("ninja_keys_license_codes_phoneids", "GUID", "old", "PhoneId", "before")
        Insert("ninja_keys_license_codes_logs", "GUID", "old", "PhoneId", "before")
        Dim errors, inserts, updates As Integer
        Queries.Sync.SaveLicenseCodesParams({"old", "new"}.Select(Function(g) New ninja_keys_license_codes_params With {
            .GUID = g, .Params = "p-" & g, .CreatedDate = Stamp, .RoboTimeStamp = Stamp}).ToList(), errors, inserts, updates)
        Queries.Sync.SaveLicenseCodesPhoneIDs({"old", "new"}.Select(Function(g) New ninja_keys_license_codes_phoneids With {
            .GUID = g, .PhoneId = "p-" & g, .LicenseKey = 100, .LastVersionUpdate = Stamp, .CreatedDate = Stamp, .RoboTimeStamp = Stamp}).ToList(), errors, inserts, updates)
        Queries.Sync.SaveLicenseCodesLogs({"old", "new"}.Select(Function(g) New ninja_keys_license_codes_logs With {
            .GUID = g, .PhoneId = "p-" & g, .Reason = True, .CreatedDate = Stamp, .RoboTimeStamp = Stamp}).ToList(), errors, inserts, updates)
        ' Two rows in each of three tables give six updates, again with none counted as inserts.
        Assert.Equal({0, 0, 6}, {errors, inserts, updates})
        ' new sorts before old, so p-new then p-old shows that the old row was overwritten and the
        ' new one added.
        Assert.Equal({"p-new", "p-old"}, Column("SELECT Params FROM ninja_keys_license_codes_params ORDER BY GUID"))
        Assert.Equal({"p-new", "p-old"}, Column("SELECT PhoneId FROM ninja_keys_license_codes_phoneids ORDER BY GUID"))
        Assert.Equal({"p-new", "p-old"}, Column("SELECT PhoneId FROM ninja_keys_license_codes_logs ORDER BY GUID"))
    End Sub

    <Fact>
    Public Sub DeletingPhoneIdsDeletesTheirLogs()
        NewDatabase()
        For Each phone In {"P1", "P2", "P3"}
            ' Only P3 gets key 101, so the deletes below, all keyed 100, match only P1 and P2.
            Insert("ninja_keys_license_codes_phoneids", "GUID", phone, "LicenseKey", If(phone = "P3", 101, 100), "PhoneId", "id-" & phone)
            Insert("ninja_keys_license_codes_logs", "GUID", "L" & phone, "LicenseKey", If(phone = "P3", 101, 100), "PhoneId", "id-" & phone)
        Next
        Dim deletes = {"P1", "P2"}.Select(Function(p) New ninja_keys_license_codes_phoneids_deletes With {.PhoneIdGUID = p, .LicenseKey = 100, .PhoneId = "id-" & p}).ToList()
        Dim errors, count As Integer
        Assert.True(Queries.Sync.DeletePhoneIDs(deletes, errors, count))
        Assert.Equal(2, count)
        Assert.Equal({"P3"}, Column("SELECT GUID FROM ninja_keys_license_codes_phoneids"))
        ' Only LP3 remains, so the logs of P1 and P2 went with their phone IDs.
        Assert.Equal({"LP3"}, Column("SELECT GUID FROM ninja_keys_license_codes_logs"))
    End Sub

End Class
