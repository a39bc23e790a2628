''' <summary>
''' Checks GlobalQueries reads against rows inserted after CheckDbTables has built the tables.
''' PollData gives each poll table one row meant to pass every filter and other rows that each fail
''' one condition. It then flattens the returned DataSet into text, so the same helper runs on MySQL
''' directly and on SQLite in a child AppDomain through RunIn and SetResult. The other tests check
''' brand salts and profiles built from params rows.
''' </summary>
Public Class GlobalQueriesTests

    ''' <summary>
    ''' Poll data of an active scheme S1 beside an inactive S2 and a deleted S3, each table's
    ''' GUIDs as "Name:guid,guid" lines.
    ''' </summary>
    Private Shared Sub PollData()
        CheckDbTables(False, False)
        ' One day either side of now, so R3 and M3 have limits already past.
        Dim later As Date = Now.AddDays(1), earlier As Date = Now.AddDays(-1)
        Insert("ninja_schemes", "GUID", "S1", "active", 1, "Deleted", 0)
        ' S2 is inactive and S3 deleted. Rows under S2 (G3, A3, R4, M2) must disappear with it.
        Insert("ninja_schemes", "GUID", "S2", "active", 0, "Deleted", 0)
        Insert("ninja_schemes", "GUID", "S3", "active", 1, "Deleted", 1)
        Insert("ninja_groups", "GUID", "G1", "SchemeGUID", "S1", "active", 1, "Deleted", 0)
        ' G2 is inactive, so only G1 remains.
        Insert("ninja_groups", "GUID", "G2", "SchemeGUID", "S1", "active", 0, "Deleted", 0)
        Insert("ninja_groups", "GUID", "G3", "SchemeGUID", "S2", "active", 1, "Deleted", 0)
        Insert("ninja_accounts", "GUID", "A1", "GroupGUID", "G1", "active", 1, "Deleted", 0)
        ' A2 is deleted, so only A1 remains.
        Insert("ninja_accounts", "GUID", "A2", "GroupGUID", "G1", "active", 1, "Deleted", 1)
        Insert("ninja_accounts", "GUID", "A3", "GroupGUID", "G3", "active", 1, "Deleted", 0)
        Insert("ninja_poll_reload", "GUID", "R1", "SchemeGUID", "S1", "PollActionID", "reload", "PollDateLimit", later)
        ' R2 has an empty action id and R3 an expired limit.
        Insert("ninja_poll_reload", "GUID", "R2", "SchemeGUID", "S1", "PollActionID", "", "PollDateLimit", later)
        Insert("ninja_poll_reload", "GUID", "R3", "SchemeGUID", "S1", "PollActionID", "reload", "PollDateLimit", earlier)
        Insert("ninja_poll_reload", "GUID", "R4", "SchemeGUID", "S2", "PollActionID", "reload", "PollDateLimit", later)
        Insert("ninja_poll_messages", "GUID", "M1", "SchemeGUID", "S1", "PollMessageID", "m", "MessageDateLimit", later, "MessageEditorGUID", "E1")
        Insert("ninja_poll_messages", "GUID", "M2", "SchemeGUID", "S2", "PollMessageID", "m", "MessageDateLimit", later, "MessageEditorGUID", "E2")
        ' M3, expired, and M4, with an empty id, both point at E2. Since E2 is absent from the
        ' expected result, editor rows follow only the selected messages.
        Insert("ninja_poll_messages", "GUID", "M3", "SchemeGUID", "S1", "PollMessageID", "m", "MessageDateLimit", earlier, "MessageEditorGUID", "E2")
        Insert("ninja_poll_messages", "GUID", "M4", "SchemeGUID", "S1", "PollMessageID", "", "MessageDateLimit", later, "MessageEditorGUID", "E2")
        Insert("ninja_message_editor", "GUID", "E1", "Message", "hello")
        Insert("ninja_message_editor", "GUID", "E2", "Message", "bye")
        Dim ds As DataSet = Queries.GlobalQueries.GetPollData()
        ' One "TableName:guids" line per table, with the GUIDs sorted so row order from the
        ' database does not matter.
        SetResult(String.Join(vbLf, ds.Tables.Cast(Of DataTable)().Select(
            Function(t) t.TableName & ":" & String.Join(",", t.Rows.Cast(Of DataRow)().Select(Function(r) r("GUID")).OrderBy(Function(g) g)))))
    End Sub

    Private Const ExpectedPollData As String = "PollSchemes:S1" & vbLf & "PollGroups:G1" & vbLf & "PollAccounts:A1" & vbLf &
        "PollReloads:R1" & vbLf & "PollMessages:M1" & vbLf & "PollMessageEditor:E1"

    <Fact>
    Public Sub PollDataOnMySql()
        EmptyDatabase()
        PollData()
        ' On MySQL the helper ran in this domain, so the result is read from this domain's data.
        Assert.Equal(ExpectedPollData, AppDomain.CurrentDomain.GetData("result"))
    End Sub

    <Fact>
    Public Sub PollDataOnSQLite()
        ' RunIn empties the SQLite database in the child domain first.
        Assert.Equal(ExpectedPollData, RunIn(SQL2.dbTypes.SQLite, AddressOf PollData))
    End Sub

    <Fact>
    Public Sub BrandSaltsComeFromTheCleanedParamsOfBrands()
        EmptyDatabase()
        CheckDbTables(False, False)
        Insert("ninja_schemes", "GUID", "S1", "isBrand", 1)
        Insert("ninja_schemes", "GUID", "S2", "isBrand", 0)
        Insert("ninja_schemes", "GUID", "S3", "isBrand", 1)
        Insert("ninja_schemes", "GUID", "S4", "isBrand", 1)
        ' The spaces before the key and around "=" are trimmed, giving salt1. S2 is not a brand,
        ' S3's line starts with ";" and S4's params type is 8, so only S1 is returned.
        Insert("ninja_params", "GUID", "P1", "SchemeGUID", "S1", "paramsType", 9, "params", "a=b" & vbCrLf & "  \WebApp\ParamSalt = salt1 ")
        Insert("ninja_params", "GUID", "P2", "SchemeGUID", "S2", "paramsType", 9, "params", "\WebApp\ParamSalt=salt2")
        Insert("ninja_params", "GUID", "P3", "SchemeGUID", "S3", "paramsType", 9, "params", ";\WebApp\ParamSalt=salt3")
        Insert("ninja_params", "GUID", "P4", "SchemeGUID", "S4", "paramsType", 8, "params", "\WebApp\ParamSalt=salt4")
        Dim salts = Queries.GlobalQueries.GetBrandsParamSalts()
        Assert.Equal({"S1=salt1"}, salts.Select(Function(s) s.SchemeGUID & "=" & s.Salt))
    End Sub

    <Fact>
    Public Sub ProfilesHoldTheUndeletedParamsOfUndeletedSchemes()
        EmptyDatabase()
        CheckDbTables(False, False)
        Insert("ninja_schemes", "GUID", "S1", "Deleted", 0)
        Insert("ninja_schemes", "GUID", "S2", "Deleted", 1)
        ' P2 is deleted and P3 belongs to the deleted S2.
        Insert("ninja_params", "GUID", "P1", "SchemeGUID", "S1", "Deleted", 0, "params", "x=1" & vbCrLf & vbCrLf & " y=2 ")
        Insert("ninja_params", "GUID", "P2", "SchemeGUID", "S1", "Deleted", 1, "params", "z=3")
        Insert("ninja_params", "GUID", "P3", "SchemeGUID", "S2", "Deleted", 0, "params", "w=4")
        Dim profiles = Queries.GlobalQueries.GetAllProfiles()
        ' The expected value is a single entry: the blank line is gone, CRLF became LF and " y=2 "
        ' is trimmed.
        Assert.Equal({"S1:x=1" & vbLf & "y=2"}, profiles.Select(Function(p) p.SchemeGUID & ":" & String.Join("|", p.Params)))
    End Sub

End Class
