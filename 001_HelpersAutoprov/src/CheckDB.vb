Imports HelpersBrileVia
Imports HelpersBrileVia.SQL2
Imports HelpersBrileVia.XML
Imports HelpersBrileVia.SQL2.OleDB
Imports HelpersBrileVia.SQL2.OleDB.CheckDB
Imports HelpersBrileVia.SQL2.SQLite
Imports HelpersBrileVia.SQL2.SQLite.CheckDB
Imports System.Configuration
Imports HelpersBrileVia.Tools.Configurations
Imports System.Data.OleDb
Imports HelpersBrileVia.IO
Partial Public Class Queries

    Partial Public Class CheckDB


#Region "OleDB"
        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB

            ''' <summary>
            ''' Lists the columns the poll requests table must have and passes them to the inherited
            ''' CheckDBTable, with the table name taken from DB.GetTableName for the
            ''' ninja_poll_requests entry.
            ''' </summary>
            Private Shared Sub poll_requests()
                Dim fields As New ArrayList
                fields.Add(New TableField("LICID", FieldType.fText255toMemo, "", True))
                fields.Add(New TableField("LCID", FieldType.fInt, "0", False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("AccountGUID", FieldType.fText255, "", False))
                ' Default values are passed as strings even for numeric and date columns; date
                ' defaults come from Common.OleDbDate(Nothing, True) here.
                fields.Add(New TableField("PollDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), fields)
            End Sub

            Private Shared Sub poll_reload()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("PollActionID", FieldType.fText255, "", False))
                fields.Add(New TableField("AccountGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("PollDateLimit", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), fields)
            End Sub
            Private Shared Sub poll_messages()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("MessageEditorGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("GroupGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("AccountGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("PollMessageID", FieldType.fText255, "", False))
                fields.Add(New TableField("MessageLevel", FieldType.fInt, "0", False))
                fields.Add(New TableField("MessageDateLimit", FieldType.fDate, Common.OleDbDate(Nothing, True), False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), fields)
            End Sub
            ''' <summary>
            ''' PollCount passes an empty default, while the other fInt columns in these routines
            ''' pass "0".
            ''' </summary>
            Private Shared Sub poll_counter()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255toMemo, "", True))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("PollCount", FieldType.fInt, "", False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)
            End Sub
            ''' <summary>
            ''' Fields are grouped by topic; the "0" defaults on the fByte columns keep each flag
            ''' off unless a row sets it.
            ''' </summary>
            Private Shared Sub schemes()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("Description", FieldType.fText255toMemo, "", False))
                fields.Add(New TableField("active", FieldType.fByte, "0", False))
                fields.Add(New TableField("isBrand", FieldType.fByte, "0", False))
                fields.Add(New TableField("fetchUrlSequence", FieldType.fLngInt, "0", False))
                fields.Add(New TableField("phoneId", FieldType.fText255toMemo, "", False))
                fields.Add(New TableField("disablePoll", FieldType.fByte, "0", False))
                ' pollTimer is the only column in these routines whose default is not empty or
                ' "0".
                fields.Add(New TableField("pollTimer", FieldType.fInt, "10", False))
                fields.Add(New TableField("priorPoll", FieldType.fByte, "0", False))
                fields.Add(New TableField("pollIndex", FieldType.fInt, "0", False))

                fields.Add(New TableField("brandId", FieldType.fInt, "0", False))
                fields.Add(New TableField("ACSActive", FieldType.fByte, "0", False))
                fields.Add(New TableField("ACSServer", FieldType.fMemo, "", False))
                fields.Add(New TableField("maxLicences", FieldType.fInt, "0", False))
                fields.Add(New TableField("validUntil", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                fields.Add(New TableField("forceDisplayName", FieldType.fByte, "0", False))
                fields.Add(New TableField("forceUsername", FieldType.fByte, "0", False))
                fields.Add(New TableField("forceAuthUsername", FieldType.fByte, "0", False))
                fields.Add(New TableField("forcePassword", FieldType.fByte, "0", False))
                fields.Add(New TableField("Deleted", FieldType.fByte, "0", False))

                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)
            End Sub


            ''' <summary>
            ''' CreatedDate passes an empty default here, while the poll tables pass
            ''' Common.OleDbDate(Nothing, True).
            ''' </summary>
            Private Shared Sub db_logs()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("agentGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("callerFunction", FieldType.fText255toMemo, "", False))
                fields.Add(New TableField("dbTable", FieldType.fText255, "", False))
                fields.Add(New TableField("sqlQuery", FieldType.fMemo, "", False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, "", False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), fields)
            End Sub

        End Class

#End Region

#Region "SQLite"
        Partial Private Class SQLite
            Inherits HelpersBrileVia.SQL2.SQLite.CheckDB

            ''' <summary>
            ''' Entry point for the SQLite store. Shadows hides the base class CheckDB, so a call
            ''' through this class runs this list instead. A table routine that is not listed here
            ''' is not checked by this entry point, so add any new one here as well.
            ''' </summary>
            Friend Shared Shadows Sub CheckDB()
                agents()
                accounts()
                account_credentials()

                app_settings()
                autobackup()
                configuration()
                contact_groups()
                contacts()
                files()
                forms()
                groups()
                logs()
                message_editor()
                messages()
                params()

                ' Each routine builds its own field list and makes a single CheckDBTable call, so
                ' none of the shown routines reads the result of another.
                poll_requests()
                poll_messages()
                poll_reload()
                poll_counter()
                schemes()
            End Sub

            Private Shared Sub configuration()
                Dim fields As New ArrayList
                ' The SQLite TableField calls take a fifth argument, which is False for every
                ' field in this class, while the OleDB calls pass only four.
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("Active", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("AprTemplatePath", FieldType.fText255, "", False, False))
                fields.Add(New TableField("DownloadContentType", FieldType.fText255, "", False, False))
                fields.Add(New TableField("DownloadFileName", FieldType.fText255, "", False, False))
                fields.Add(New TableField("UseCryptedParams", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), fields)
            End Sub
            Private Shared Sub app_settings()
                Dim fields As New ArrayList
                ' This table has no GUID column. SettingType is the field that gets True as the
                ' fourth argument, where every other table gives it to GUID.
                fields.Add(New TableField("SettingType", FieldType.fBool, "0", True, False))
                fields.Add(New TableField("SettingName", FieldType.fText255, "", False, False))
                fields.Add(New TableField("SettingValue", FieldType.fText255, "", False, False))
                fields.Add(New TableField("SettingData", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), fields)
            End Sub

            Private Shared Sub agents()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("Active", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("IsSuperAdmin", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Rights", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Schemes", FieldType.fText255, "", False, False))
                fields.Add(New TableField("LoginName", FieldType.fText255, "", False, False))
                fields.Add(New TableField("LoginPsw", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Salutation", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Firstname", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Lastname", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Email", FieldType.fText255, "", False, False))
                ' This SQLite table also builds its CreatedDate default with
                ' Common.OleDbDate(Nothing, True).
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), fields)
            End Sub
            Private Shared Sub accounts()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("GroupGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("active", FieldType.fBool, "0", False, False))

                fields.Add(New TableField("description", FieldType.fText255, "", False, False))
                ' In accounts, pollIndex is declared as fBool, while the schemes table on the
                ' OleDB side declares pollIndex as fInt.
                fields.Add(New TableField("pollIndex", FieldType.fBool, "0", False, False))

                fields.Add(New TableField("intUsername", FieldType.fText255, "", False, False))
                fields.Add(New TableField("intPassword", FieldType.fText255, "", False, False))
                fields.Add(New TableField("pcInfo", FieldType.fText255, "", False, False))

                fields.Add(New TableField("CostUnit", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), fields)
            End Sub
        End Class
#End Region

    End Class

End Class
