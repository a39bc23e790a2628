' Makes sure the provisioning tables exist for whichever database type SQL2 reports, then seeds
' them on a primary server. CheckDbTables first runs the schema check for that database type; the
' MySQL one builds a column list per table and hands it to SQL2.CheckDBTable. On a primary server
' it then sees whether the provisioning data tables are all empty. If they are, it loads a base
' configuration file into shared fields that callers read through the two read-only properties. It
' also gives each account that lacks one a credentials row. CheckDefaultConfig and
' CheckDefaultAgent are separate entry points, each inserting one default row when its table has
' no undeleted rows.
Imports BrileVia
Imports XLicense.API
Imports System.Web.Configuration
Imports HelpersBrileVia

Partial Public Class Queries

#Region "Db checks"

    Partial Public Class CheckDB

        ''' <summary>
        ''' Set to True only by CheckBasicConfiguration, and only when the provisioning tables were
        ''' empty and the base configuration file had content. It is never set back to False there,
        ''' so a later run that finds data leaves an earlier True in place.
        ''' </summary>
        Private Shared pImportBaseConfiguration As Boolean
        ''' <summary>
        ''' Raw bytes of the base configuration file, stored together with the flag above, and
        ''' Nothing until then.
        ''' </summary>
        Private Shared pBaseConfigurationData As Byte()

#Region "Properties"

        ''' <summary>
        ''' Callers should test this before reading BaseConfigurationData, which stays Nothing while
        ''' this is False.
        ''' </summary>
        Public Shared ReadOnly Property ImportBaseConfiguration As Boolean
            Get
                Return pImportBaseConfiguration
            End Get
        End Property

        ''' <summary>
        ''' Returns the shared array itself, so a caller that changes its bytes changes what later
        ''' callers read.
        ''' </summary>
        Public Shared ReadOnly Property BaseConfigurationData As Byte()
            Get
                Return pBaseConfigurationData
            End Get
        End Property

#End Region

#Region "Base funcs"

        ''' <summary>
        ''' Always returns True, whatever the checks below do. The two licensing flags reach only
        ''' the MySQL branch, and serverType only decides whether the seeding steps run.
        ''' </summary>
        Public Shared Function CheckDbTables(serverType As XLicense.Enums.ServerType, licensingEnabled As Boolean, licensingUseInternRequest As Boolean) As Boolean
            ' A database type other than these three falls through with no schema check, but on a
            ' primary server the seeding below still runs against whatever tables exist.
            Select Case SQL2.GetDbType()
                Case SQL2.dbTypes.MySQL
                    MySQL.CheckDB(licensingEnabled, licensingUseInternRequest)
                Case SQL2.dbTypes.OleDB
                    OleDB.CheckDB()
                Case SQL2.dbTypes.SQLite
                    SQLite.CheckDB()
            End Select

            'check basic configuration
            If serverType = XLicense.Enums.ServerType.Primary Then
                ' Both seeding steps read tables that the schema check above has just ensured.
                CheckBasicConfiguration()
                UpdateAccountCredentials()
            End If


            Return True
        End Function

        ''' <summary>
        ''' Treats the install as fresh only when the combined row count is zero. For example,
        ''' counts of 0, 0 and 0 load the file, while 0, 3 and 0 give a total of 3 and skip it.
        ''' </summary>
        Private Shared Sub CheckBasicConfiguration()
            Dim cntAllProvTables As Integer = 0
            For Each tbl In {AutoprovConsts.dbTables.ninja_schemes,
                             AutoprovConsts.dbTables.ninja_params,
                             AutoprovConsts.dbTables.ninja_messages}
                ' Passes an empty filter, unlike the "Deleted=0" filter used by the default
                ' checks, so any row present in these tables blocks the import.
                cntAllProvTables += SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(tbl), "")
            Next
            If cntAllProvTables = 0 Then
                ' PhysicalApplicationPath ends with a path separator, so App_Data is appended
                ' directly. HttpContext.Current is Nothing outside a web request, so this only
                ' works while a request is being served.
                Dim filename As String = String.Format("{0}App_Data\base_configuration.bin", System.Web.HttpContext.Current.Request.PhysicalApplicationPath)

                Dim buffer As Byte() = InOut.FileToByteArray("", filename)
                ' A Nothing or zero-length result leaves both shared fields unchanged, so a
                ' missing or empty file just skips the import.
                If Not buffer Is Nothing AndAlso buffer.Length > 0 Then
                    pImportBaseConfiguration = True
                    pBaseConfigurationData = buffer
                End If
            End If
        End Sub

        ''' <summary>
        ''' Backfills credentials. Each account with no row in the credentials table gets one built
        ''' from its own DisplayName, Username, AuthUsername and Password at CredentialsIndex 0.
        ''' Returns the SaveMultiRow result, or False when no account needed a row.
        ''' </summary>
        Private Shared Function UpdateAccountCredentials() As Boolean
            Dim rval As Boolean = False
            Dim tblname_accounts As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts)
            Dim tblname_account_credentials As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials)

            ' Loads both tables in full and matches them in memory, not through a join in the
            ' database.
            Dim dt_ninjaAccounts As DataTable = SQL2.SELECT_FROM_TABLE(tblname_accounts, "", "")
            Dim dt_ninjaAccountsCredentials As DataTable = SQL2.SELECT_FROM_TABLE(tblname_account_credentials, "", "")

            ' Collects each new row as its own list of field values so that all of them are saved
            ' in a single call after the loop.
            Dim newRows As New ArrayList()

            For Each rw_account As DataRow In dt_ninjaAccounts.Rows
                ' Looks up the account's GUID in the credentials table. For an account with GUID
                ' ab12 and no row whose AccountGUID is ab12, Select returns an empty array and a
                ' row is built.
                If dt_ninjaAccountsCredentials.Select(String.Format("AccountGUID='{0}'", rw_account("GUID"))).Length = 0 Then
                    '-----
                    'check for needed columns
                    If dt_ninjaAccounts.Columns.Contains("DisplayName") And
                        dt_ninjaAccounts.Columns.Contains("Username") And
                        dt_ninjaAccounts.Columns.Contains("AuthUsername") And
                        dt_ninjaAccounts.Columns.Contains("Password") Then

                        Dim fieldvals As New ArrayList
                        fieldvals.Add(New SQL2.FieldValue("AccountGUID", rw_account("GUID")))
                        ' Index 0 marks the copied values as the account's first credentials set.
                        fieldvals.Add(New SQL2.FieldValue("CredentialsIndex", 0))
                        fieldvals.Add(New SQL2.FieldValue("DisplayName", rw_account("DisplayName")))
                        fieldvals.Add(New SQL2.FieldValue("Username", rw_account("Username")))
                        fieldvals.Add(New SQL2.FieldValue("AuthUsername", rw_account("AuthUsername")))
                        fieldvals.Add(New SQL2.FieldValue("Password", rw_account("Password")))

                        newRows.Add(fieldvals)
                    End If
                    '-----
                End If
            Next

            If newRows.Count > 0 Then
                ' Saves all collected rows in one call, with GUID as the string-typed key column
                ' of the credentials table.
                rval = SQL2.SaveMultiRow(tblname_account_credentials, newRows, "GUID", GetType(String), 0)
            End If

            Return rval
        End Function

        ''' <summary>
        ''' Inserts one configuration row only when no row has Deleted=0, so running it again after
        ''' a row exists changes nothing. Deleted is not among the values written.
        ''' </summary>
        Public Shared Sub CheckDefaultConfig()
            Dim tblname As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration)
            If SQL2.SELECT_COUNT_FROM_TABLE(tblname, "Deleted=0") = 0 Then
                Dim fieldvals As New ArrayList

                ' The new GUID is used both as a column value and as the key passed to SaveRow.
                Dim newid As String = Common.NewGUID(32)

                fieldvals.Add(New SQL2.FieldValue("GUID", newid))
                fieldvals.Add(New SQL2.FieldValue("active", 1))
                fieldvals.Add(New SQL2.FieldValue("AprTemplatePath", "c:\xwcg\xwcg_template.apr"))
                fieldvals.Add(New SQL2.FieldValue("DownloadContentType", "application/apr"))
                fieldvals.Add(New SQL2.FieldValue("DownloadFileName", "key.apr"))
                ' The configuration table declares UseCryptedParams as text, so this stores the
                ' number 1 in a text column.
                fieldvals.Add(New SQL2.FieldValue("UseCryptedParams", 1))

                SQL2.SaveRow(tblname, fieldvals, "GUID", newid, True)
            End If
        End Sub

        ''' <summary>
        ''' Seeds one active super-admin agent when no agent row has Deleted=0. Rights and Schemes
        ''' are left empty, so this agent's access rests on the isSuperAdmin flag.
        ''' </summary>
        Public Shared Sub CheckDefaultAgent()
            Dim tblname As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_agents)
            If SQL2.SELECT_COUNT_FROM_TABLE(tblname, "Deleted=0") = 0 Then
                Dim fieldvals As New ArrayList

                Dim newid As String = Common.NewGUID(32)

                fieldvals.Add(New SQL2.FieldValue("GUID", newid))
                fieldvals.Add(New SQL2.FieldValue("active", 1))
                fieldvals.Add(New SQL2.FieldValue("isSuperAdmin", 1))
                fieldvals.Add(New SQL2.FieldValue("Rights", ""))
                fieldvals.Add(New SQL2.FieldValue("Schemes", ""))
                ' The login is the host's appSettings DefaultAgentLoginName and DefaultAgentLoginPsw,
                ' "1" and "1" where it sets none.
                fieldvals.Add(New SQL2.FieldValue("LoginName", If(WebConfigurationManager.AppSettings("DefaultAgentLoginName"), "1")))
                fieldvals.Add(New SQL2.FieldValue("LoginPsw", If(WebConfigurationManager.AppSettings("DefaultAgentLoginPsw"), "1")))
                ' Salutation is declared bool in the agents table, so 0 is its false value.
                fieldvals.Add(New SQL2.FieldValue("Salutation", 0))
                fieldvals.Add(New SQL2.FieldValue("Firstname", "Super"))
                fieldvals.Add(New SQL2.FieldValue("Lastname", "Admin"))
                fieldvals.Add(New SQL2.FieldValue("Email", "superadmin@mydomain.com"))
                ' Writing Deleted=0 explicitly makes this row count in the Deleted=0 check above,
                ' so the agent is not seeded again.
                fieldvals.Add(New SQL2.FieldValue("Deleted", 0))

                SQL2.SaveRow(tblname, fieldvals, "GUID", newid, True)

            End If
        End Sub

#End Region

        Private Partial Class MySQL
            Inherits SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Checks the core tables in a fixed order. The licence-code tables are added only when
            ''' licensing is enabled, and the licence-request tables only when internal requests are
            ''' used. The second test does not depend on the first, so request tables can be created
            ''' with licensing off.
            ''' </summary>
            Friend Shared Sub CheckDB(licensingEnabled As Boolean, licensingUseInternRequest As Boolean)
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
                poll_requests()
                poll_messages()
                poll_reload()
                poll_counter()
                poll_incoming()
                schemes()
                db_logs()
                If licensingEnabled Then
                    ' Only the licence-codes table check receives the internal-request flag.
                    ninja_keys_license_codes(licensingUseInternRequest)
                    ninja_keys_license_codes_phoneids()
                    ninja_keys_license_codes_phoneids_deletes()
                    ninja_keys_license_codes_params()
                    ninja_keys_license_codes_logs()
                    ninja_keys_license_error_logs()
                End If
                If licensingUseInternRequest Then
                    ninja_keys_request_customers()
                    ninja_keys_request_license()
                    ninja_keys_request_license_history()
                    ninja_keys_request_license_calculation()
                    ninja_keys_request_license_calculation_updates()
                    ninja_keys_request_license_calculation_cancellations()
                    ninja_keys_request_license_calculation_hardcopy()
                    ninja_keys_license_pricing()
                End If
            End Sub

            ''' <summary>
            ''' In each column list the third argument names the column before it, with an empty
            ''' string for the first column. The sixth argument is True only for that first column.
            ''' </summary>
            Private Shared Sub configuration()
                Dim fields As New ArrayList

                fields.Add(New MySQL.TableField("GUID", MySQL.FieldType.varchar, "", False, "", True, False))
                fields.Add(New MySQL.TableField("Active", MySQL.FieldType.bool, "GUID", False, "", False, False))
                fields.Add(New MySQL.TableField("AprTemplatePath", MySQL.FieldType.text, "Active", False, "", False, False))
                fields.Add(New MySQL.TableField("DownloadContentType", MySQL.FieldType.text, "AprTemplatePath", False, "", False, False))
                fields.Add(New MySQL.TableField("DownloadFileName", MySQL.FieldType.text, "DownloadContentType", False, "", False, False))
                fields.Add(New MySQL.TableField("UseCryptedParams", MySQL.FieldType.text, "DownloadFileName", False, "", False, False))
                fields.Add(New MySQL.TableField("Deleted", MySQL.FieldType.bool, "UseCryptedParams", False, "", False, False))
                ' The fourth argument is True for RoboTimeStamp here, but False for the same
                ' column in app_settings and account_credentials.
                fields.Add(New MySQL.TableField("RoboTimeStamp", MySQL.FieldType.timestamp, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), fields)
            End Sub

            ''' <summary>
            ''' Unlike the other tables shown, this one starts with a tinyint SettingType column,
            ''' not a GUID. It is the only column given a fifth argument, "0".
            ''' </summary>
            Private Shared Sub app_settings()
                Dim fields As New ArrayList

                fields.Add(New MySQL.TableField("SettingType", MySQL.FieldType.tinyint, "", False, "0", True, False))
                fields.Add(New MySQL.TableField("SettingName", MySQL.FieldType.varchar, "SettingType", False, "", False, False))
                fields.Add(New MySQL.TableField("SettingValue", MySQL.FieldType.text, "SettingName", False, "", False, False))
                ' A longblob holds binary setting data next to the text value. It is the one
                ' column in this table whose fourth argument is True.
                fields.Add(New MySQL.TableField("SettingData", MySQL.FieldType.longblob, "SettingValue", True, "", False, False))
                fields.Add(New MySQL.TableField("RoboTimeStamp", MySQL.FieldType.timestamp, "SettingData", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), fields)
            End Sub

            ''' <summary>
            ''' These columns cover every field that CheckDefaultAgent writes, apart from
            ''' CreatedDate, which the seed row leaves unset.
            ''' </summary>
            Private Shared Sub agents()
                Dim fields As New ArrayList

                fields.Add(New MySQL.TableField("GUID", MySQL.FieldType.varchar, "", False, "", True, False))
                fields.Add(New MySQL.TableField("Active", MySQL.FieldType.bool, "GUID", False, "", False, False))
                fields.Add(New MySQL.TableField("IsSuperAdmin", MySQL.FieldType.bool, "Active", False, "", False, False))
                fields.Add(New MySQL.TableField("Rights", MySQL.FieldType.text, "IsSuperAdmin", False, "", False, False))
                fields.Add(New MySQL.TableField("Schemes", MySQL.FieldType.text, "Rights", False, "", False, False))
                fields.Add(New MySQL.TableField("LoginName", MySQL.FieldType.varchar, "Schemes", False, "", False, False))
                fields.Add(New MySQL.TableField("LoginPsw", MySQL.FieldType.varchar, "LoginName", False, "", False, False))
                fields.Add(New MySQL.TableField("Salutation", MySQL.FieldType.bool, "LoginPsw", False, "", False, False))
                fields.Add(New MySQL.TableField("Firstname", MySQL.FieldType.longtext, "Salutation", False, "", False, False))
                fields.Add(New MySQL.TableField("Lastname", MySQL.FieldType.longtext, "Firstname", False, "", False, False))
                fields.Add(New MySQL.TableField("Email", MySQL.FieldType.text, "Lastname", False, "", False, False))
                fields.Add(New MySQL.TableField("CreatedDate", MySQL.FieldType.datetime, "Email", False, "", False, False))
                fields.Add(New MySQL.TableField("Deleted", MySQL.FieldType.bool, "CreatedDate", False, "", False, False))
                fields.Add(New MySQL.TableField("RoboTimeStamp", MySQL.FieldType.timestamp, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), fields)
            End Sub

            ''' <summary>
            ''' Holds account, scheme and group links and login data, but none of the DisplayName,
            ''' Username, AuthUsername or Password columns that UpdateAccountCredentials needs
            ''' before it will copy anything.
            ''' </summary>
            Private Shared Sub accounts()
                Dim fields As New ArrayList

                fields.Add(New MySQL.TableField("GUID", MySQL.FieldType.varchar, "", False, "", True, False))
                fields.Add(New MySQL.TableField("SchemeGUID", MySQL.FieldType.varchar, "GUID", False, "", False, False))
                fields.Add(New MySQL.TableField("GroupGUID", MySQL.FieldType.varchar, "SchemeGUID", False, "", False, False))
                fields.Add(New MySQL.TableField("active", MySQL.FieldType.bool, "GroupGUID", False, "", False, False))
                fields.Add(New MySQL.TableField("description", MySQL.FieldType.longtext, "active", False, "", False, False))
                fields.Add(New MySQL.TableField("pollIndex", MySQL.FieldType.int, "description", False, "", False, False))
                fields.Add(New MySQL.TableField("intUsername", MySQL.FieldType.longtext, "pollIndex", False, "", False, False))
                fields.Add(New MySQL.TableField("intPassword", MySQL.FieldType.longtext, "intUsername", False, "", False, False))
                fields.Add(New MySQL.TableField("pcInfo", MySQL.FieldType.text, "intPassword", False, "", False, False))
                fields.Add(New MySQL.TableField("CostUnit", MySQL.FieldType.text, "pcInfo", False, "", False, False))
                fields.Add(New MySQL.TableField("Deleted", MySQL.FieldType.bool, "CostUnit", False, "", False, False))
                fields.Add(New MySQL.TableField("RoboTimeStamp", MySQL.FieldType.timestamp, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), fields)
            End Sub

            ''' <summary>
            ''' The column names match the field values written by UpdateAccountCredentials, and
            ''' GUID is the key column that SaveMultiRow is given.
            ''' </summary>
            Private Shared Sub account_credentials()
                Dim fields As New ArrayList

                fields.Add(New MySQL.TableField("GUID", MySQL.FieldType.varchar, "", False, "", True, False))
                fields.Add(New MySQL.TableField("AccountGUID", MySQL.FieldType.varchar, "GUID", False, "", False, False))
                fields.Add(New MySQL.TableField("CredentialsIndex", MySQL.FieldType.int, "AccountGUID", False, "", False, False))
                fields.Add(New MySQL.TableField("DisplayName", MySQL.FieldType.longtext, "CredentialsIndex", False, "", False, False))
                fields.Add(New MySQL.TableField("Username", MySQL.FieldType.longtext, "DisplayName", False, "", False, False))
                fields.Add(New MySQL.TableField("AuthUsername", MySQL.FieldType.longtext, "Username", False, "", False, False))
                fields.Add(New MySQL.TableField("Password", MySQL.FieldType.longtext, "AuthUsername", False, "", False, False))
                fields.Add(New MySQL.TableField("RoboTimeStamp", MySQL.FieldType.timestamp, "Password", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), fields)
            End Sub

            ''' <summary>
            ''' Records one row per backup run. Unlike most tables here, it has no Deleted or
            ''' RoboTimeStamp column.
            ''' </summary>
            Private Shared Sub autobackup()
                Dim fields As New ArrayList

                fields.Add(New MySQL.TableField("GUID", MySQL.FieldType.varchar, "", False, "", True, False))
                fields.Add(New MySQL.TableField("DataLength", MySQL.FieldType.bigint, "GUID", False, "", False, False))
                ' CntTables is a tinyint, while the row and error counts use bigint.
                fields.Add(New MySQL.TableField("CntTables", MySQL.FieldType.tinyint, "DataLength", False, "", False, False))
                fields.Add(New MySQL.TableField("CntRows", MySQL.FieldType.bigint, "CntTables", False, "", False, False))
                fields.Add(New MySQL.TableField("CntErrors", MySQL.FieldType.bigint, "CntRows", False, "", False, False))
                fields.Add(New MySQL.TableField("CreatedDate", MySQL.FieldType.datetime, "CntErrors", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), fields)
            End Sub

            ''' <summary>
            ''' The only table shown that declares a char column, ExternGUID, next to the varchar
            ''' GUID columns.
            ''' </summary>
            Private Shared Sub contact_groups()
                Dim fields As New ArrayList

                fields.Add(New MySQL.TableField("GUID", MySQL.FieldType.varchar, "", False, "", True, False))
                fields.Add(New MySQL.TableField("ExternGUID", MySQL.FieldType.[char], "GUID", False, "", False, False))
                fields.Add(New MySQL.TableField("SchemeGUID", MySQL.FieldType.varchar, "ExternGUID", False, "", False, False))
                fields.Add(New MySQL.TableField("Persistent", MySQL.FieldType.bool, "SchemeGUID", False, "", False, False))
                fields.Add(New MySQL.TableField("ReadOnly", MySQL.FieldType.bool, "Persistent", False, "", False, False))
                fields.Add(New MySQL.TableField("Expanded", MySQL.FieldType.bool, "ReadOnly", False, "", False, False))
                fields.Add(New MySQL.TableField("Designation", MySQL.FieldType.longtext, "Expanded", False, "", False, False))
                fields.Add(New MySQL.TableField("CreatedDate", MySQL.FieldType.datetime, "Designation", False, "", False, False))
                fields.Add(New MySQL.TableField("RoboTimeStamp", MySQL.FieldType.timestamp, "CreatedDate", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), fields)
            End Sub

        End Class

    End Class

#End Region


End Class
