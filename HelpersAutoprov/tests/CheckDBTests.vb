''' <summary>
''' Exercises Queries.CheckDB against the shared database, which Host empties before each test. The
''' expected table lists below are prefixed and sorted through Named, then compared with the
''' catalogue after CheckDbTables runs with different licensing flags. Other tests drop columns and
''' rerun the check to see them restored in place, and run the same check in a child AppDomain
''' configured for SQLite or OleDB. The rest cover the base configuration import, the copy of old
''' account columns into credentials, and the default configuration and agent rows. The tests share
''' one database and the Queries state, so each starts from EmptyDatabase or NewDatabase.
''' </summary>
Public Class CheckDBTests

    Private Shared ReadOnly LocalTables As String() = {"agents", "accounts", "account_credentials", "app_settings", "autobackup",
        "configuration", "contact_groups", "contacts", "files", "forms", "groups", "logs", "message_editor", "messages", "params",
        "poll_requests", "poll_messages", "poll_reload", "poll_counter", "schemes"}
    ''' <summary>
    ''' MySQL gets the local tables plus these two. The licence and request lists are expected only
    ''' when their flags are on, as the first test shows.
    ''' </summary>
    Private Shared ReadOnly MySqlTables As String() = LocalTables.Concat({"poll_incoming", "db_logs"}).ToArray()
    Private Shared ReadOnly LicenceTables As String() = {"keys_license_codes", "keys_license_codes_phoneids",
        "keys_license_codes_phoneids_deletes", "keys_license_codes_params", "keys_license_codes_logs", "keys_license_error_logs"}
    Private Shared ReadOnly RequestTables As String() = {"keys_request_customers", "keys_request_license", "keys_request_license_history",
        "keys_request_license_calculation", "keys_request_license_calculation_updates", "keys_request_license_calculation_cancellations",
        "keys_request_license_calculation_hardcopy", "keys_license_pricing"}

    ''' <summary>
    ''' Flattens any number of lists, prefixes each name with "ninja_" and sorts ordinally, the same
    ''' way Tables() sorts. Named({"b"}, {"a"}) gives ninja_a, ninja_b, so it can be compared
    ''' element by element with the catalogue.
    ''' </summary>
    Private Shared Function Named(ParamArray lists()() As String) As List(Of String)
        Return lists.SelectMany(Function(l) l).Select(Function(t) "ninja_" & t).OrderBy(Function(t) t, StringComparer.Ordinal).ToList()
    End Function

    <Fact>
    Public Sub MySqlCheckCreatesTheLicenceAndRequestTablesByTheirFlags()
        EmptyDatabase()
        ' With both flags off, only the MySQL tables exist.
        CheckDbTables(False, False)
        Assert.Equal(Named(MySqlTables), Tables())
        ' A log row with a request id exists before the request tables do, so the later runs are
        ' checked against data already there.
        Insert("ninja_logs", "GUID", "L1", "reqID", "r1")
        ' The second flag alone adds the request tables.
        CheckDbTables(False, True)
        Assert.Equal(Named(MySqlTables, RequestTables), Tables())
        CheckDbTables(True, True)
        ' The repeated run must leave the tables unchanged.
        CheckDbTables(True, True)
        Assert.Equal(Named(MySqlTables, RequestTables, LicenceTables), Tables())
        ' The request id of a log stays through each run.
        Assert.Equal({"r1"}, Column("SELECT reqID FROM ninja_logs"))
    End Sub

    <Fact>
    Public Sub MySqlCheckAddsMissingColumnsAfterTheColumnTheyName()
        ' Each table, with one more column at its end, lacks every other column, then every
        ' column between those: the check puts each back after the column it names.
        NewDatabase()
        Dim tables As List(Of String) = Named({"accounts", "account_credentials", "groups", "params", "keys_license_codes", "keys_license_codes_params"})
        ' The appended Extra column becomes the last column. Because j runs from 1 to Count-2, the
        ' first column and Extra are never dropped, so every dropped column still has a named
        ' neighbour before it.
        tables.ForEach(Sub(t) SQL2.ExecuteCommand("ALTER TABLE " & t & " ADD COLUMN Extra TEXT"))
        ' The full column order is taken before any drop and is the expected result of each pass.
        Dim columns As List(Of List(Of String)) = tables.Select(Function(t) TableColumns(t)).ToList()
        ' With GUID,a,b,c,Extra, parity 0 drops b, and the check must put it back after a. Parity
        ' 1 then drops a and c, leaving GUID,b,Extra, so a must go after GUID and c after b.
        For Each parity As Integer In {0, 1}
            For i As Integer = 0 To tables.Count - 1
                For j As Integer = 1 To columns(i).Count - 2
                    If j Mod 2 = parity Then SQL2.ExecuteCommand("ALTER TABLE " & tables(i) & " DROP COLUMN " & columns(i)(j))
                Next
            Next
            CheckDbTables(True, True)
            For i As Integer = 0 To tables.Count - 1
                Assert.Equal(columns(i), TableColumns(tables(i)))
            Next
        Next
        ' The licence codes table gets the request columns after GUID.
        EmptyDatabase()
        ' The licence tables are created first without the request columns. The next run with the
        ' request flag must insert those columns directly after GUID.
        CheckDbTables(True, False)
        CheckDbTables(True, True)
        Assert.Equal({"GUID", "CustomerGUID", "ShopCustomerGUID", "ShopInvoiceGUID", "ShopArticleGUID", "CustomerNumber", "InvoiceNumber"},
                     TableColumns("ninja_keys_license_codes").Take(7))
    End Sub

    ''' <summary>
    ''' Runs inside the child AppDomain, where only data set with SetResult comes back. The table
    ''' list, the contacts columns and the Active/CreatedDate type and default pairs are joined with
    ''' "|" into one string.
    ''' </summary>
    Private Shared Sub CheckLocalTables()
        CheckDbTables(False, False)
        SetResult(String.Join(",", Tables()) & "|" & String.Join(",", TableColumns("ninja_contacts")) & "|" &
                  String.Join(",", Column("SELECT type || ' ' || ifnull(dflt_value, '') FROM pragma_table_info('ninja_agents') WHERE name IN ('Active', 'CreatedDate')")))
    End Sub

    ''' <summary>
    ''' Checks the local tables on that type and compares them with its list; agentsDdl is the
    ''' type and default of the Active and CreatedDate columns of ninja_agents.
    ''' </summary>
    Private Shared Sub AssertLocalTables(type As SQL2.dbTypes, agentsDdl As String)
        ' RunIn empties that type's database in the child domain, then runs CheckLocalTables. The
        ' string is split back into its three parts.
        Dim result As String() = CStr(RunIn(type, AddressOf CheckLocalTables)).Split("|"c)
        Assert.Equal(String.Join(",", Named(LocalTables)), result(0))
        Assert.Equal(27, result(1).Split(","c).Length)
        Assert.Equal(agentsDdl, result(2))
    End Sub

    <Fact>
    Public Sub SQLiteCheckCreatesItsTables()
        ' On SQLite the Active column is declared BOOLEAN.
        AssertLocalTables(SQL2.dbTypes.SQLite, "BOOLEAN 0,DATETIME '0001-01-01 00:00:00'")
    End Sub

    <Fact>
    Public Sub OleDBCheckRunsAccessDdlOnTheStandIn()
        ' Here Active is BIT, while the CreatedDate default matches SQLite's.
        AssertLocalTables(SQL2.dbTypes.OleDB, "BIT 0,DATETIME '0001-01-01 00:00:00'")
    End Sub

    ''' <summary>
    ''' AppPath differs per AppDomain, so this path does too.
    ''' </summary>
    Private Shared ReadOnly BaseConfiguration As String = AppPath & "App_Data/base_configuration.bin"

    <Fact>
    Public Sub BaseConfigurationIsReadIntoAnEmptyDatabase()
        EmptyDatabase()
        Directory.CreateDirectory(AppPath & "App_Data")
        File.WriteAllBytes(BaseConfiguration, {1, 2, 3})
        ' On an empty database the check reads the file, sets ImportBaseConfiguration and keeps
        ' its bytes.
        CheckDbTables(False, False)
        Assert.True(Queries.CheckDB.ImportBaseConfiguration)
        Assert.Equal({1, 2, 3}, Queries.CheckDB.BaseConfigurationData)
    End Sub

    <Fact>
    Public Sub BaseConfigurationIsSkippedWithoutAFileOrWithARow()
        EmptyDatabase()
        Directory.CreateDirectory(AppPath & "App_Data")
        File.Delete(BaseConfiguration)
        CheckDbTables(False, False)
        ' Whatever the run without a file left is the reference. Assert.Same then proves later
        ' runs assign nothing, not just something equal.
        Dim before As Byte() = Queries.CheckDB.BaseConfigurationData
        ' An empty file is skipped like a missing one.
        File.WriteAllBytes(BaseConfiguration, {})
        CheckDbTables(False, False)
        Assert.Same(before, Queries.CheckDB.BaseConfigurationData)
        ' One message row makes the database count as not empty, so even a non-empty file is then
        ' ignored.
        Insert("ninja_messages", "GUID", "m1", "active", 1)
        File.WriteAllBytes(BaseConfiguration, {9, 9})
        CheckDbTables(False, False)
        Assert.Same(before, Queries.CheckDB.BaseConfigurationData)
    End Sub

    <Fact>
    Public Sub AccountsWithoutCredentialsGetOneRowFromTheirOldColumns()
        EmptyDatabase()
        ' Old layout: credentials live in columns of ninja_accounts and there is no credentials
        ' table.
        SQL2.ExecuteCommand("CREATE TABLE ninja_accounts (GUID VARCHAR(64) PRIMARY KEY, DisplayName TEXT, Username TEXT, AuthUsername TEXT, Password TEXT)")
        Insert("ninja_accounts", "GUID", "a1", "DisplayName", "Ann", "Username", "ann", "AuthUsername", "ann-auth", "Password", "pw1")
        Insert("ninja_accounts", "GUID", "a2", "DisplayName", "Bob", "Username", "bob", "AuthUsername", "bob-auth", "Password", "pw2")
        ' The first run copies a1 and a2. The second run copies a3, added in between, without
        ' duplicating the others, giving exactly three rows.
        CheckDbTables(False, False)
        Insert("ninja_accounts", "GUID", "a3", "DisplayName", "Cy", "Username", "cy", "AuthUsername", "cy-auth", "Password", "pw3")
        CheckDbTables(False, False)

        Dim rows As DataTable = SQL2.SELECT_FROM_TABLE("ninja_account_credentials", "", "AccountGUID")
        ' Rows are ordered by AccountGUID, and each copied row has CredentialsIndex 0.
        Assert.Equal({"a1|0|Ann|ann|ann-auth|pw1", "a2|0|Bob|bob|bob-auth|pw2", "a3|0|Cy|cy|cy-auth|pw3"},
                     rows.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", {"AccountGUID", "CredentialsIndex", "DisplayName", "Username", "AuthUsername", "Password"}.Select(Function(c) r(c)))))
        ' Generated GUIDs are 32 lowercase hex characters.
        Assert.All(rows.Rows.Cast(Of DataRow)(), Sub(r) Assert.Matches("^[0-9a-f]{32}$", CStr(r("GUID"))))
    End Sub

    <Fact>
    Public Sub DefaultConfigIsInsertedOnlyWithoutAnUndeletedRow()
        NewDatabase()
        Queries.CheckDB.CheckDefaultConfig()
        ' A second call leaves a single row.
        Queries.CheckDB.CheckDefaultConfig()
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_configuration", ""))
        Assert.Equal("key.apr", SQL2.SELECT_SCALAR_FROM_TABLE("ninja_configuration", "DownloadFileName", "", GetType(String)))
        SQL2.ExecuteCommand("UPDATE ninja_configuration SET Deleted=1")
        ' With the only row deleted, the call inserts a fresh one, so one undeleted row sits
        ' beside the deleted one.
        Queries.CheckDB.CheckDefaultConfig()
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_configuration", "Deleted=0"))
        Assert.Equal(2, SQL2.SELECT_COUNT_FROM_TABLE("ninja_configuration", ""))
    End Sub

    <Fact>
    Public Sub DefaultAgentIsTheFirstAgent()
        NewDatabase()
        ' NewDatabase creates no agent.
        Assert.Null(Queries.GlobalQueries.GetFirstAgentGUID())
        Queries.CheckDB.CheckDefaultAgent()
        ' A repeated call adds no second agent.
        Queries.CheckDB.CheckDefaultAgent()
        Dim agents As DataTable = SQL2.SELECT_FROM_TABLE("ninja_agents", "IsSuperAdmin=1 AND LoginName='admin' AND LoginPsw='admin-pw'", "")
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_agents", ""))
        ' The first agent is the super admin created above.
        Assert.Equal(agents.Rows(0)("GUID"), Queries.GlobalQueries.GetFirstAgentGUID())
    End Sub

End Class
