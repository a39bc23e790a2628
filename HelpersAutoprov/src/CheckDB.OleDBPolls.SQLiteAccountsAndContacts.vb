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
                ' Builds a new ArrayList on each call, and CheckDBTable receives the fields in the
                ' order they are added. LICID is the field given True as the fourth argument here,
                ' the role GUID has in the other tables, and it uses fText255toMemo.
                Dim fields As New ArrayList
                fields.Add(New TableField("LICID", FieldType.fText255toMemo, "", True))
                ' Numeric defaults such as the "0" for LCID are passed as strings, like the text
                ' defaults.
                fields.Add(New TableField("LCID", FieldType.fInt, "0", False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("AccountGUID", FieldType.fText255, "", False))
                ' Default values are passed as strings even for numeric and date columns; date
                ' defaults come from Common.OleDbDate(Nothing, True) here.
                fields.Add(New TableField("PollDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                ' CheckDBTable is called without a qualifier, so it resolves in the OleDB CheckDB
                ' scope that this class inherits from.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the poll reload table. The four GUID columns are
            ''' plain fText255 strings with empty defaults, and GUID is the one given True.
            ''' </summary>
            Private Shared Sub poll_reload()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("PollActionID", FieldType.fText255, "", False))
                fields.Add(New TableField("AccountGUID", FieldType.fText255, "", False))
                ' PollDateLimit gets its default from Common.OleDbDate, which is evaluated when
                ' this TableField is built.
                fields.Add(New TableField("PollDateLimit", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), fields)
            End Sub
            ''' <summary>
            ''' Builds the expected columns of the poll message table. The OleDB TableField takes no
            ''' predecessor column, so column order here is only the order of the Add calls.
            ''' </summary>
            Private Shared Sub poll_messages()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("MessageEditorGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("GroupGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("AccountGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("PollMessageID", FieldType.fText255, "", False))
                ' MessageLevel is the only fInt in this table and starts at "0".
                fields.Add(New TableField("MessageLevel", FieldType.fInt, "0", False))
                ' Both date columns, MessageDateLimit and CreatedDate, get a computed
                ' Common.OleDbDate default.
                fields.Add(New TableField("MessageDateLimit", FieldType.fDate, Common.OleDbDate(Nothing, True), False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), fields)
            End Sub
            ''' <summary>
            ''' PollCount passes an empty default, while the other fInt columns in these routines
            ''' pass "0".
            ''' </summary>
            Private Shared Sub poll_counter()
                ' GUID is fText255toMemo in this table, while poll_reload and poll_messages
                ' declare their GUID as fText255.
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255toMemo, "", True))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("PollCount", FieldType.fInt, "", False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False))
                ' RoboTimeStamp is an fDate with an empty default, like every RoboTimeStamp field
                ' in this file, instead of the computed date default.
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)
            End Sub
            ''' <summary>
            ''' Fields are grouped by topic; the "0" defaults on the fByte columns keep each flag
            ''' off unless a row sets it.
            ''' </summary>
            Private Shared Sub schemes()
                ' Builds the expected columns of the scheme table for OleDB. Because no
                ' predecessor is named, the blank-line groups only order the Add calls.
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("Description", FieldType.fText255toMemo, "", False))
                ' active and isBrand are fByte flags, the flag type used on the OleDB side. The
                ' SQLite routines use fBool for the same kind of column.
                fields.Add(New TableField("active", FieldType.fByte, "0", False))
                fields.Add(New TableField("isBrand", FieldType.fByte, "0", False))
                ' fetchUrlSequence is the only fLngInt column in these OleDB routines.
                fields.Add(New TableField("fetchUrlSequence", FieldType.fLngInt, "0", False))
                fields.Add(New TableField("phoneId", FieldType.fText255toMemo, "", False))
                fields.Add(New TableField("disablePoll", FieldType.fByte, "0", False))
                ' pollTimer is the only column in these routines whose default is not empty or
                ' "0".
                fields.Add(New TableField("pollTimer", FieldType.fInt, "10", False))
                ' priorPoll is added after pollTimer here, so it comes after pollTimer in the list
                ' that CheckDBTable receives.
                fields.Add(New TableField("priorPoll", FieldType.fByte, "0", False))
                fields.Add(New TableField("pollIndex", FieldType.fInt, "0", False))

                ' brandId and pollIndex are fInt with default "0".
                fields.Add(New TableField("brandId", FieldType.fInt, "0", False))
                fields.Add(New TableField("ACSActive", FieldType.fByte, "0", False))
                ' ACSServer is fMemo, while ACSActive is the fByte flag next to it.
                fields.Add(New TableField("ACSServer", FieldType.fMemo, "", False))
                fields.Add(New TableField("maxLicences", FieldType.fInt, "0", False))
                ' validUntil gets the computed Common.OleDbDate default, like the date columns of
                ' the poll tables.
                fields.Add(New TableField("validUntil", FieldType.fDate, Common.OleDbDate(Nothing, True), False))

                ' The four force flags and Deleted are fByte with "0", so a new scheme row starts
                ' with all of them off.
                fields.Add(New TableField("forceDisplayName", FieldType.fByte, "0", False))
                fields.Add(New TableField("forceUsername", FieldType.fByte, "0", False))
                fields.Add(New TableField("forceAuthUsername", FieldType.fByte, "0", False))
                fields.Add(New TableField("forcePassword", FieldType.fByte, "0", False))
                fields.Add(New TableField("Deleted", FieldType.fByte, "0", False))

                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False))

                ' The name comes from the ninja_schemes entry of DB.GetTableName.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)
            End Sub


            ''' <summary>
            ''' CreatedDate passes an empty default here, while the poll tables pass
            ''' Common.OleDbDate(Nothing, True).
            ''' </summary>
            Private Shared Sub db_logs()
                ' Builds the expected columns of the query log table. Every default in this list
                ' is empty, including the date columns.
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True))
                fields.Add(New TableField("agentGUID", FieldType.fText255, "", False))
                fields.Add(New TableField("callerFunction", FieldType.fText255toMemo, "", False))
                ' dbTable is stored as fText255 text.
                fields.Add(New TableField("dbTable", FieldType.fText255, "", False))
                ' sqlQuery is fMemo, so it holds longer text than the fText255 columns.
                fields.Add(New TableField("sqlQuery", FieldType.fMemo, "", False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, "", False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False))

                ' The check runs against the table name returned for ninja_db_logs.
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
                ' Runs the table routines one after another in this fixed order. The routines
                ' defined in this class are Private Shared, so this Friend method is how code
                ' outside the class reaches them. Nothing here catches exceptions, so an exception
                ' from one routine stops every call listed after it.
                agents()
                accounts()
                account_credentials()

                ' Settings and configuration tables come next, followed by the contact, file,
                ' form, group, log and message tables, in the order they are called.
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
                ' params runs last in this group, before the poll routines. Moving it does not
                ' change what it checks, because no routine here reads state another one sets.
                params()

                ' Each routine builds its own field list and makes a single CheckDBTable call, so
                ' none of the shown routines reads the result of another.
                poll_requests()
                ' poll_messages is called before poll_reload here, which differs from the order
                ' the routines are defined in. Any order works, because each call is independent.
                poll_messages()
                poll_reload()
                poll_counter()
                ' schemes closes the list, so its table is checked after every poll table.
                schemes()
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the configuration table. GUID gets True as the fourth
            ''' argument, and the two fBool flags, Active and Deleted, default to "0".
            ''' </summary>
            Private Shared Sub configuration()
                Dim fields As New ArrayList
                ' The SQLite TableField calls take a fifth argument, which is False for every
                ' field in this class, while the OleDB calls pass only four.
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                ' A "0" default on an fBool column keeps the flag off until a row sets it. The
                ' same pattern appears on every fBool field in this class except the ones that
                ' pass True.
                fields.Add(New TableField("Active", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("AprTemplatePath", FieldType.fText255, "", False, False))
                fields.Add(New TableField("DownloadContentType", FieldType.fText255, "", False, False))
                fields.Add(New TableField("DownloadFileName", FieldType.fText255, "", False, False))
                ' UseCryptedParams is declared as fText255 with an empty default, not as an fBool
                ' flag, so any value written to it is stored as text.
                fields.Add(New TableField("UseCryptedParams", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                ' The name passed to CheckDBTable comes from the DB.GetTableName lookup for the
                ' ninja_configuration entry, not from a string literal in this routine.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), fields)
            End Sub
            ''' <summary>
            ''' Builds the expected columns of the application settings table, four setting fields
            ''' plus RoboTimeStamp.
            ''' </summary>
            Private Shared Sub app_settings()
                Dim fields As New ArrayList
                ' This table has no GUID column. SettingType is the field that gets True as the
                ' fourth argument, where every other table gives it to GUID.
                fields.Add(New TableField("SettingType", FieldType.fBool, "0", True, False))
                ' SettingName and SettingValue are fText255, while the larger payload goes into
                ' SettingData as fMemo.
                fields.Add(New TableField("SettingName", FieldType.fText255, "", False, False))
                fields.Add(New TableField("SettingValue", FieldType.fText255, "", False, False))
                fields.Add(New TableField("SettingData", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                ' The check runs against the table name returned for the ninja_app_settings entry.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the agent table, covering login data, personal data,
            ''' three fBool flags and a creation date.
            ''' </summary>
            Private Shared Sub agents()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("Active", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("IsSuperAdmin", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Rights", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Schemes", FieldType.fText255, "", False, False))
                fields.Add(New TableField("LoginName", FieldType.fText255, "", False, False))
                ' LoginPsw is declared as a plain fText255 column with an empty default, like
                ' LoginName.
                fields.Add(New TableField("LoginPsw", FieldType.fText255, "", False, False))
                ' Salutation is an fBool with default "0", so it holds only two states.
                fields.Add(New TableField("Salutation", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Firstname", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Lastname", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Email", FieldType.fText255, "", False, False))
                ' This SQLite table also builds its CreatedDate default with
                ' Common.OleDbDate(Nothing, True).
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False, False))
                ' Deleted is followed only by RoboTimeStamp, the same ending the accounts, forms,
                ' groups and logs tables use.
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), fields)
            End Sub
            ''' <summary>
            ''' Builds the expected columns of the account table. Fields are grouped by topic: keys
            ''' and flags, description and pollIndex, internal credentials, then cost unit and the
            ''' closing pair.
            ''' </summary>
            Private Shared Sub accounts()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("GroupGUID", FieldType.fText255, "", False, False))
                ' active and Deleted are fBool columns with default "0".
                fields.Add(New TableField("active", FieldType.fBool, "0", False, False))

                fields.Add(New TableField("description", FieldType.fText255, "", False, False))
                ' In accounts, pollIndex is declared as fBool, while the schemes table on the
                ' OleDB side declares pollIndex as fInt.
                fields.Add(New TableField("pollIndex", FieldType.fBool, "0", False, False))

                ' intUsername, intPassword and pcInfo are all fText255 with empty defaults.
                fields.Add(New TableField("intUsername", FieldType.fText255, "", False, False))
                fields.Add(New TableField("intPassword", FieldType.fText255, "", False, False))
                fields.Add(New TableField("pcInfo", FieldType.fText255, "", False, False))

                ' CostUnit is stored as text, not as a number.
                fields.Add(New TableField("CostUnit", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                ' The check targets the table name that DB.GetTableName returns for
                ' ninja_accounts.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the credential table. Each row points to an account
            ''' through AccountGUID and carries its position in CredentialsIndex.
            ''' </summary>
            Private Shared Sub account_credentials()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("AccountGUID", FieldType.fText255, "", False, False))
                ' The routines in this class declare their integer columns with FieldType.INT,
                ' while the OleDB routines use fInt and fLngInt. CredentialsIndex defaults to "0".
                fields.Add(New TableField("CredentialsIndex", FieldType.INT, "0", False, False))
                fields.Add(New TableField("DisplayName", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Username", FieldType.fText255, "", False, False))
                fields.Add(New TableField("AuthUsername", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Password", FieldType.fText255, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the auto-backup table. It is the only table in this
            ''' class without a RoboTimeStamp column, so CreatedDate is its last field.
            ''' </summary>
            Private Shared Sub autobackup()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                ' The four counters, DataLength, CntTables, CntRows and CntErrors, are INT columns
                ' that start at "0".
                fields.Add(New TableField("DataLength", FieldType.INT, "0", False, False))
                fields.Add(New TableField("CntTables", FieldType.INT, "0", False, False))
                fields.Add(New TableField("CntRows", FieldType.INT, "0", False, False))
                fields.Add(New TableField("CntErrors", FieldType.INT, "0", False, False))
                ' The CreatedDate default is computed by Common.OleDbDate each time this
                ' TableField is constructed, which happens on every call to the routine.
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the contact group table, keyed by GUID and linked to
            ''' an outside record through ExternGUID and to a scheme through SchemeGUID.
            ''' </summary>
            Private Shared Sub contact_groups()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("ExternGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False, False))
                ' Persistent, ReadOnly and Expanded are fBool flags defaulting to "0".
                fields.Add(New TableField("Persistent", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("ReadOnly", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Expanded", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Designation", FieldType.fText255, "", False, False))
                ' Here CreatedDate passes an empty default. agents, autobackup, files and logs
                ' pass Common.OleDbDate(Nothing, True) instead.
                fields.Add(New TableField("CreatedDate", FieldType.fDate, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the contact table. At 27 fields it is the widest list
            ''' in this class.
            ''' </summary>
            Private Shared Sub contacts()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("ExternGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("GroupGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Persistent", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("ReadOnly", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Firstname", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Lastname", FieldType.fText255, "", False, False))
                ' Company, Email and WebSite are fMemo, while the other name and address fields
                ' are fText255.
                fields.Add(New TableField("Company", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("Position", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Email", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("WebSite", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("Street", FieldType.fText255, "", False, False))
                ' Zip is an INT column with default "0", while Street, City and Country are text.
                fields.Add(New TableField("Zip", FieldType.INT, "0", False, False))
                fields.Add(New TableField("City", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Country", FieldType.fText255, "", False, False))
                ' SDI and AccountSlot are also INT columns that start at "0".
                fields.Add(New TableField("SDI", FieldType.INT, "0", False, False))
                fields.Add(New TableField("Phone1", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Phone2", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Phone3", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Phone4", FieldType.fText255, "", False, False))
                fields.Add(New TableField("Entity", FieldType.fText255, "", False, False))
                ' IsPresenceRelevant is the third fBool flag in this table, after Persistent and
                ' ReadOnly.
                fields.Add(New TableField("AccountSlot", FieldType.INT, "0", False, False))
                fields.Add(New TableField("IsPresenceRelevant", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("Remark", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the file table, which holds the file name, the size
            ''' and the content per scheme.
            ''' </summary>
            Private Shared Sub files()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("FileName", FieldType.fText255, "", False, False))
                fields.Add(New TableField("FileSize", FieldType.INT, "0", False, False))
                ' FileBytes is declared fMemo, so the content is kept in a memo column, and
                ' FileSize is a separate INT with default "0".
                fields.Add(New TableField("FileBytes", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the form table, combining a type, a description, memo
            ''' content and three INT layout values.
            ''' </summary>
            Private Shared Sub forms()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("isActive", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("formType", FieldType.INT, "0", False, False))
                fields.Add(New TableField("description", FieldType.fText255, "", False, False))
                fields.Add(New TableField("content", FieldType.fMemo, "", False, False))
                ' width, height and positioning are INT columns with default "0".
                fields.Add(New TableField("width", FieldType.INT, "0", False, False))
                fields.Add(New TableField("height", FieldType.INT, "0", False, False))
                fields.Add(New TableField("positioning", FieldType.INT, "0", False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the group table, each group tied to a scheme through
            ''' SchemeGUID.
            ''' </summary>
            Private Shared Sub groups()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("active", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("description", FieldType.fText255, "", False, False))
                fields.Add(New TableField("priorPoll", FieldType.fBool, "0", False, False))
                ' In this table pollIndex is an INT, while the accounts table declares its
                ' pollIndex as fBool.
                fields.Add(New TableField("pollIndex", FieldType.INT, "0", False, False))
                ' params is an fMemo column with an empty default.
                fields.Add(New TableField("params", FieldType.fMemo, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), fields)
            End Sub

            ''' <summary>
            ''' Builds the expected columns of the request log table. Most of its fields are
            ''' fText255 values copied from a request.
            ''' </summary>
            Private Shared Sub logs()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.fText255, "", True, False))
                fields.Add(New TableField("schemeGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("accountGUID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqLIC", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqLCID", FieldType.fText255, "", False, False))
                ' LicenseKey is fText255 here, alongside the other request fields.
                fields.Add(New TableField("LicenseKey", FieldType.fText255, "", False, False))
                fields.Add(New TableField("VersionID", FieldType.fText255, "", False, False))
                fields.Add(New TableField("WindowsUser", FieldType.fText255, "", False, False))
                fields.Add(New TableField("LocalIP", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqDisplayName", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqUsername", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqAuthUsername", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqPassword", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqIntUsername", FieldType.fText255, "", False, False))
                fields.Add(New TableField("reqIntPassword", FieldType.fText255, "", False, False))
                ' errorIndex is the only integer column in this table and defaults to "0".
                fields.Add(New TableField("errorIndex", FieldType.INT, "0", False, False))
                fields.Add(New TableField("responseParams", FieldType.fMemo, "", False, False))
                ' CreatedDate gets the computed Common.OleDbDate default, while RoboTimeStamp
                ' keeps an empty one.
                fields.Add(New TableField("CreatedDate", FieldType.fDate, Common.OleDbDate(Nothing, True), False, False))
                fields.Add(New TableField("Deleted", FieldType.fBool, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.fDate, "", False, False))
                ' The check targets the table name returned for ninja_logs.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_logs), fields)
            End Sub
        End Class
#End Region

    End Class

End Class
