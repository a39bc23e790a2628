' Declares the column layouts of the message, parameter, poll, scheme and log tables for the
' SQLite backend, and adds a few shared query helpers. Each private sub in the nested SQLite class
' fills an ArrayList with TableField entries, resolves its table's name through DB.GetTableName,
' and passes both to SQL2.CheckDBTable. Common turns a field name into a "later than now"
' condition written in the date syntax of whichever database SQL2 reports. dbTables caches
' resolved table names, which GlobalQueries reads. The subs share no state, so they do not depend
' on being called in any order.
Imports HelpersBrileVia
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.SQL2

Partial Public Class Queries

    Partial Public Class CheckDB

        Partial Private Class SQLite
            Inherits HelpersBrileVia.SQL2.SQLite.CheckDB

            ''' <summary>
            ''' In every list in this class the fourth TableField argument is True only for the
            ''' first field, and the fifth is always False. The third argument is the default
            ''' written as text, so integer defaults such as Width 300 and Height 200 are passed as
            ''' strings.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))
                AL.Add(New TableField("Message", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("Width", FieldType.INT, "300", False, False))
                AL.Add(New TableField("Height", FieldType.INT, "200", False, False))
                AL.Add(New TableField("Modal", FieldType.INT, "0", False, False))
                AL.Add(New TableField("FadeInMS", FieldType.INT, "0", False, False))
                AL.Add(New TableField("FormBorder", FieldType.INT, "0", False, False))
                AL.Add(New TableField("Position", FieldType.INT, "0", False, False))
                AL.Add(New TableField("TopMost", FieldType.INT, "0", False, False))
                ' The table name is looked up again each time the sub runs, unlike the fields of
                ' dbTables below, which are resolved once and kept.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), AL)
            End Sub

            Private Shared Sub messages()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))

                ' active and Deleted are INT columns defaulting to 0, and messages, params and
                ' schemes all carry this same pair.
                AL.Add(New TableField("active", FieldType.INT, "0", False, False))

                AL.Add(New TableField("messageType", FieldType.INT, "0", False, False))
                ' LCID is VARCHAR here and lcid is VARCHAR in params, but LCID is INT in
                ' poll_requests, so a value compared across these tables needs converting.
                AL.Add(New TableField("LCID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("messageId", FieldType.INT, "0", False, False))
                AL.Add(New TableField("messageXML", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("Deleted", FieldType.INT, "0", False, False))
                ' RoboTimeStamp gets an empty default in every table, unlike the date columns
                ' whose default comes from OleDbDate(Nothing, True).
                AL.Add(New TableField("RoboTimeStamp", FieldType.DATE_TIME, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), AL)
            End Sub

            Private Shared Sub params()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))
                AL.Add(New TableField("SchemeGUID", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("active", FieldType.INT, "0", False, False))

                AL.Add(New TableField("paramsType", FieldType.INT, "0", False, False))
                AL.Add(New TableField("lcid", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("messageType", FieldType.INT, "0", False, False))
                AL.Add(New TableField("params", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("Deleted", FieldType.INT, "0", False, False))
                AL.Add(New TableField("RoboTimeStamp", FieldType.DATE_TIME, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), AL)
            End Sub

            Private Shared Sub poll_requests()
                Dim AL As New ArrayList()
                ' This is the only table here whose first, True-flagged field is LICID rather than
                ' GUID.
                AL.Add(New TableField("LICID", FieldType.VARCHAR, "", True, False))
                ' LCID is INT with an empty default, as PollCount is in poll_counter, while the
                ' other INT columns get a numeric default such as "0".
                AL.Add(New TableField("LCID", FieldType.INT, "", False, False))
                AL.Add(New TableField("SchemeGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("AccountGUID", FieldType.VARCHAR, "", False, False))
                ' The PollDate default is produced by calling OleDbDate when the sub runs, not
                ' written as a fixed literal.
                AL.Add(New TableField("PollDate", FieldType.DATE_TIME, OleDbDate(Nothing, True), False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), AL)
            End Sub

            Private Shared Sub poll_reload()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))
                AL.Add(New TableField("SchemeGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("PollActionID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("AccountGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("PollDateLimit", FieldType.DATE_TIME, OleDbDate(Nothing, True), False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), AL)
            End Sub

            ''' <summary>
            ''' The row ties a message editor entry, a scheme, a group and an account together by
            ''' their GUID strings. The columns are declared as plain VARCHAR.
            ''' </summary>
            Private Shared Sub poll_messages()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))
                AL.Add(New TableField("MessageEditorGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("SchemeGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("GroupGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("AccountGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("PollMessageID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("MessageLevel", FieldType.INT, "0", False, False))
                ' A query can test MessageDateLimit against the current time with
                ' Common.FieldDateLimit("MessageDateLimit").
                AL.Add(New TableField("MessageDateLimit", FieldType.DATE_TIME, OleDbDate(Nothing, True), False, False))
                AL.Add(New TableField("CreatedDate", FieldType.DATE_TIME, OleDbDate(Nothing, True), False, False))


                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), AL)
            End Sub

            Private Shared Sub poll_counter()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))

                AL.Add(New TableField("SchemeGUID", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("PollCount", FieldType.INT, "", False, False))
                AL.Add(New TableField("CreatedDate", FieldType.DATE_TIME, OleDbDate(Nothing, True), False, False))

                AL.Add(New TableField("RoboTimeStamp", FieldType.DATE_TIME, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), AL)
            End Sub

            ''' <summary>
            ''' schemes is the widest table here: it holds poll settings, ACS settings, a licence
            ''' cap with validUntil, and four force* flags. Every INT column defaults to 0 except
            ''' pollTimer, which defaults to 10.
            ''' </summary>
            Private Shared Sub schemes()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))
                AL.Add(New TableField("Description", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("active", FieldType.INT, "0", False, False))
                AL.Add(New TableField("isBrand", FieldType.INT, "0", False, False))

                AL.Add(New TableField("fetchUrlSequence", FieldType.INT, "0", False, False))
                AL.Add(New TableField("phoneId", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("disablePoll", FieldType.INT, "0", False, False))
                AL.Add(New TableField("pollTimer", FieldType.INT, "10", False, False))
                AL.Add(New TableField("priorPoll", FieldType.INT, "0", False, False))
                AL.Add(New TableField("pollIndex", FieldType.INT, "0", False, False))

                AL.Add(New TableField("brandId", FieldType.INT, "0", False, False))

                AL.Add(New TableField("ACSActive", FieldType.INT, "0", False, False))
                AL.Add(New TableField("ACSServer", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("maxLicences", FieldType.INT, "0", False, False))
                AL.Add(New TableField("validUntil", FieldType.DATE_TIME, OleDbDate(Nothing, True), False, False))

                AL.Add(New TableField("forceDisplayName", FieldType.INT, "0", False, False))
                AL.Add(New TableField("forceUsername", FieldType.INT, "0", False, False))
                AL.Add(New TableField("forceAuthUsername", FieldType.INT, "0", False, False))
                AL.Add(New TableField("forcePassword", FieldType.INT, "0", False, False))

                AL.Add(New TableField("Deleted", FieldType.INT, "0", False, False))
                AL.Add(New TableField("RoboTimeStamp", FieldType.DATE_TIME, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), AL)
            End Sub

            ''' <summary>
            ''' Unlike poll_messages and poll_counter, db_logs gives CreatedDate an empty default,
            ''' the same as RoboTimeStamp, instead of an OleDbDate value.
            ''' </summary>
            Private Shared Sub db_logs()
                Dim AL As New ArrayList()
                AL.Add(New TableField("GUID", FieldType.VARCHAR, "", True, False))
                AL.Add(New TableField("agentGUID", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("callerFunction", FieldType.VARCHAR, "", False, False))
                AL.Add(New TableField("dbTable", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("sqlQuery", FieldType.VARCHAR, "", False, False))

                AL.Add(New TableField("CreatedDate", FieldType.DATE_TIME, "", False, False))

                AL.Add(New TableField("RoboTimeStamp", FieldType.DATE_TIME, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), AL)
            End Sub

        End Class

    End Class

    ''' <summary>
    ''' Inside Queries the simple name Common resolves to this nested class. Because it inherits the
    ''' library Common, callers there get FieldDateLimit alongside the inherited helpers.
    ''' </summary>
    Private Class Common
        Inherits HelpersBrileVia.Common

        ''' <summary>
        ''' Returns a condition meaning "the field is later than the current moment". Now is read on
        ''' every call. For example, FieldDateLimit("PollDateLimit") on OleDb gives
        ''' PollDateLimit&gt;#date#, where the date comes from OleDbDate(Now, True). If GetDbType
        ''' returns any type other than the three handled, result stays "", so a caller that appends
        ''' it to a WHERE clause must allow for that.
        ''' </summary>
        Friend Shared Function FieldDateLimit(fieldName As String) As String
            Dim result As String = ""
            Select Case SQL2.GetDbType()
                Case SQL2.dbTypes.MySQL
                    ' MySQL takes the date as a quoted string literal.
                    result = String.Format("{0}>'{1}'", fieldName, HelpersBrileVia.Common.MySqlDate(Now, True))
                Case SQL2.dbTypes.OleDb
                    ' OleDb uses #-delimited date literals, the Access/Jet form.
                    result = String.Format("{0}>#{1}#", fieldName, HelpersBrileVia.Common.OleDbDate(Now, True))
                Case SQL2.dbTypes.SQLite
                    ' SQLiteDate is called without the second argument the other two formatters
                    ' take, and its output is inserted unquoted.
                    result = String.Format("{0}>{1}", fieldName, HelpersBrileVia.Common.SQLiteDate(Now))
            End Select
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Shared field initializers run once, the first time dbTables is used, so each name is fixed
    ''' by DB.GetTableName at that moment and does not follow later changes. Schemes, Params,
    ''' PollReload, PollMessages and MessageEditor name the same tables whose layouts the check subs
    ''' above declare.
    ''' </summary>
    Private Class dbTables
        Inherits AutoprovConsts.dbTables

        Friend Shared Agents As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_agents)
        Friend Shared Schemes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes)
        Friend Shared Groups As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_groups)
        Friend Shared Accounts As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
        Friend Shared Params As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_params)
        Friend Shared PollReload As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload)
        Friend Shared PollMessages As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages)
        Friend Shared MessageEditor As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor)

        Friend Shared LicenseCodes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes)
        Friend Shared LicenseCodesParams As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params)
        Friend Shared LicenseCodesPhoneIDs As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids)
        Friend Shared LicenseCodesLogs As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs)
        Friend Shared LicenseCodesPhoneIDsDeletes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids_deletes)

    End Class

    Partial Public Class GlobalQueries

        ''' <summary>
        ''' Reads the GUID column of the agents table with an empty condition string, so the row
        ''' that supplies the value is left to SELECT_SCALAR_FROM_TABLE and the database's row
        ''' order. CStr then converts the returned Object to a String.
        ''' </summary>
        Public Shared Function GetFirstAgentGUID() As String
            Return CStr(SQL2.SELECT_SCALAR_FROM_TABLE(dbTables.Agents, "GUID", "", GetType(String)))
        End Function

    End Class

End Class
