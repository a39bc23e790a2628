' Declares the expected column layout of database tables for two back ends, a MySQL variant and an
' OleDB variant, both nested in Queries.CheckDB and each inheriting the matching CheckDB base
' class from HelpersBrileVia.SQL2. Every table routine builds a fresh ArrayList of TableField
' descriptors in column order and passes it to the inherited CheckDBTable, along with the table
' name that DB.GetTableName resolves from a dbTables member. The OleDB side has one Friend entry
' point, CheckDB, which runs its table routines one after another. The routines share no state of
' their own beyond the base-class members they call. The two sides use different type sets:
' TYPE_LONG_VARCHAR and TYPE_TIMESTAMP on MySQL, and TYPE_TEXT, TYPE_MEMO and TYPE_DATETIME on
' OleDB.
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.SQL2

Partial Public Class Queries
#Region "CheckDB"
    Partial Public Class CheckDB

        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

#Region "NINJA TABLES"

            ''' <summary>
            ''' Describes the cancellations table, whose rows are keyed to a customer, a scheme, an
            ''' invoice number, a customer number and a license key for one CalculationMonth.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_cancellations()

                ' A local list is built on each call, so repeated calls never accumulate fields
                ' from an earlier run.
                Dim fields As New ArrayList
                ' In every MySQL routine here, GUID is the only field given True in the sixth
                ' constructor position.
                fields.Add(New TableField("GUID", FieldType.TYPE_LONG_VARCHAR, "", , , True))
                fields.Add(New TableField("CustomerGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("SchemeGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("InvoiceNumber", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("CustomerNumber", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("LicenseKey", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("CalculationMonth", FieldType.TYPE_YEAR))
                ' RoboTimeStamp is the only field passing True in the fourth position; each MySQL
                ' table in this region ends with it.
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_TIMESTAMP, "", True))
                ' The dbTables member goes through DB.GetTableName rather than a literal, so every
                ' routine resolves its name the same way.
                CheckDBTable(DB.GetTableName(dbTables.ninja_keys_request_license_calculation_cancellations), fields)

            End Sub

            ''' <summary>
            ''' Has the same key columns as the cancellations table but no invoice, customer number
            ''' or license key, and stores a generated document per customer, scheme and month.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_hardcopy()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_LONG_VARCHAR, "", , , True))
                fields.Add(New TableField("CustomerGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("SchemeGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("CalculationMonth", FieldType.TYPE_YEAR))
                ' TYPE_MEDIUMBLOB holds the binary PDF content; it is the only binary column among
                ' the MySQL tables here.
                fields.Add(New TableField("PDF", FieldType.TYPE_MEDIUMBLOB))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_TIMESTAMP, "", True))
                CheckDBTable(DB.GetTableName(dbTables.ninja_keys_request_license_calculation_hardcopy), fields)

            End Sub

            ''' <summary>
            ''' Holds one price row per customer and scheme, starting from CalculationStart.
            ''' </summary>
            Private Shared Sub ninja_keys_license_pricing()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_LONG_VARCHAR, "", , , True))
                fields.Add(New TableField("CustomerGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("SchemeGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("SchemeDesc", FieldType.TYPE_TEXT))
                fields.Add(New TableField("CalculationStart", FieldType.TYPE_YEAR))
                ' UnitPrice is stored as TYPE_DOUBLE, a floating-point type, so values come back
                ' as binary approximations rather than exact decimals.
                fields.Add(New TableField("UnitPrice", FieldType.TYPE_DOUBLE))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_TIMESTAMP, "", True))
                CheckDBTable(DB.GetTableName(dbTables.ninja_keys_license_pricing), fields)

            End Sub

            ''' <summary>
            ''' Logs license errors, with identifying columns plus a numeric brand and error type,
            ''' the error text and a creation date.
            ''' </summary>
            Private Shared Sub ninja_keys_license_error_logs()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_LONG_VARCHAR, "", , , True))
                fields.Add(New TableField("SchemeGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("CustomerNumber", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("LicenseKey", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("PhoneId", FieldType.TYPE_TEXT))
                fields.Add(New TableField("MD5", FieldType.TYPE_LONG_VARCHAR))
                ' BrandID and ErrorType use TYPE_BIGINT_UNSIGNED, so negative codes fall outside
                ' the column's range.
                fields.Add(New TableField("BrandID", FieldType.TYPE_BIGINT_UNSIGNED))
                fields.Add(New TableField("ErrorType", FieldType.TYPE_BIGINT_UNSIGNED))
                ' TYPE_MEDIUMTEXT allows error strings longer than the varchar columns above.
                fields.Add(New TableField("ErrorString", FieldType.TYPE_MEDIUMTEXT))
                fields.Add(New TableField("CreatedDate", FieldType.TYPE_DATETIME))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_TIMESTAMP, "", True))
                CheckDBTable(DB.GetTableName(dbTables.ninja_keys_license_error_logs), fields)

            End Sub

#End Region

        End Class

        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB

            ''' <summary>
            ''' Runs the OleDB table checks in the fixed order listed; each call is independent and
            ''' receives its own field list.
            ''' </summary>
            Friend Shared Sub CheckDB()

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
                schemes()

            End Sub

            ''' <summary>
            ''' Describes the configuration table, with an Active flag, template and download
            ''' settings, and a Deleted flag.
            ''' </summary>
            Private Shared Sub configuration()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_TEXT, "", True))
                ' Boolean columns on the OleDB side pass "0" as their default value, as Active and
                ' Deleted do here.
                fields.Add(New TableField("Active", FieldType.TYPE_BOOL, "0"))
                fields.Add(New TableField("AprTemplatePath", FieldType.TYPE_MEMO))
                fields.Add(New TableField("DownloadContentType", FieldType.TYPE_MEMO))
                fields.Add(New TableField("DownloadFileName", FieldType.TYPE_MEMO))
                fields.Add(New TableField("UseCryptedParams", FieldType.TYPE_MEMO))
                fields.Add(New TableField("Deleted", FieldType.TYPE_BOOL, "0"))
                ' On OleDB, RoboTimeStamp is a plain TYPE_DATETIME with no extra flag, unlike the
                ' MySQL TYPE_TIMESTAMP version.
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_DATETIME))
                CheckDBTable(DB.GetTableName(dbTables.ninja_configuration), fields)

            End Sub

            ''' <summary>
            ''' Has no GUID column; SettingType comes first and is the field flagged True in the
            ''' fourth position.
            ''' </summary>
            Private Shared Sub app_settings()

                Dim fields As New ArrayList
                ' SettingType is a TYPE_LONG with default "0" and carries the flag that GUID
                ' carries in the other OleDB tables.
                fields.Add(New TableField("SettingType", FieldType.TYPE_LONG, "0", True))
                fields.Add(New TableField("SettingName", FieldType.TYPE_TEXT))
                fields.Add(New TableField("SettingValue", FieldType.TYPE_MEMO))
                ' TYPE_OLEOBJECT stores binary setting data next to the text value in
                ' SettingValue.
                fields.Add(New TableField("SettingData", FieldType.TYPE_OLEOBJECT))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_DATETIME))
                CheckDBTable(DB.GetTableName(dbTables.ninja_app_settings), fields)

            End Sub

            ''' <summary>
            ''' Describes the agents table, with login name and password, rights and schemes as memo
            ''' text, name fields and flags.
            ''' </summary>
            Private Shared Sub agents()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_TEXT, "", True))
                fields.Add(New TableField("Active", FieldType.TYPE_BOOL, "0"))
                fields.Add(New TableField("IsSuperAdmin", FieldType.TYPE_BOOL, "0"))
                fields.Add(New TableField("Rights", FieldType.TYPE_MEMO))
                fields.Add(New TableField("Schemes", FieldType.TYPE_MEMO))
                fields.Add(New TableField("LoginName", FieldType.TYPE_TEXT))
                fields.Add(New TableField("LoginPsw", FieldType.TYPE_TEXT))
                fields.Add(New TableField("Salutation", FieldType.TYPE_BOOL, "0"))
                fields.Add(New TableField("Firstname", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("Lastname", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("Email", FieldType.TYPE_MEMO))
                ' The CreatedDate default is produced by OleDbDate from DateTime.MinValue with
                ' True, so the default is whatever text that helper formats for the minimum date.
                fields.Add(New TableField("CreatedDate", FieldType.TYPE_DATETIME, OleDbDate(DateTime.MinValue, True)))
                fields.Add(New TableField("Deleted", FieldType.TYPE_BOOL, "0"))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_DATETIME))
                CheckDBTable(DB.GetTableName(dbTables.ninja_agents), fields)

            End Sub

            ''' <summary>
            ''' Links each account to a scheme and a group by GUID, and stores a numeric pollIndex
            ''' that defaults to "0".
            ''' </summary>
            Private Shared Sub accounts()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_TEXT, "", True))
                fields.Add(New TableField("SchemeGUID", FieldType.TYPE_TEXT))
                fields.Add(New TableField("GroupGUID", FieldType.TYPE_TEXT))
                fields.Add(New TableField("active", FieldType.TYPE_BOOL, "0"))
                fields.Add(New TableField("description", FieldType.TYPE_VARCHAR))
                ' pollIndex is a TYPE_LONG with a "0" default, so new rows start at zero when no
                ' value is given.
                fields.Add(New TableField("pollIndex", FieldType.TYPE_LONG, "0"))
                fields.Add(New TableField("intUsername", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("intPassword", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("pcInfo", FieldType.TYPE_MEMO))
                fields.Add(New TableField("CostUnit", FieldType.TYPE_MEMO))
                fields.Add(New TableField("Deleted", FieldType.TYPE_BOOL, "0"))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_DATETIME))
                CheckDBTable(DB.GetTableName(dbTables.ninja_accounts), fields)

            End Sub

            ''' <summary>
            ''' Stores several credential sets per account, told apart by CredentialsIndex and tied
            ''' back through AccountGUID.
            ''' </summary>
            Private Shared Sub account_credentials()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_TEXT, "", True))
                fields.Add(New TableField("AccountGUID", FieldType.TYPE_TEXT))
                fields.Add(New TableField("CredentialsIndex", FieldType.TYPE_LONG, "0"))
                fields.Add(New TableField("DisplayName", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("Username", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("AuthUsername", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("Password", FieldType.TYPE_VARCHAR))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_DATETIME))
                CheckDBTable(DB.GetTableName(dbTables.ninja_account_credentials), fields)

            End Sub

            ''' <summary>
            ''' Records one row per backup, holding counts of data length, tables, rows and errors,
            ''' but no RoboTimeStamp column.
            ''' </summary>
            Private Shared Sub autobackup()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_TEXT, "", True))
                fields.Add(New TableField("DataLength", FieldType.TYPE_LONG))
                fields.Add(New TableField("CntTables", FieldType.TYPE_LONG))
                fields.Add(New TableField("CntRows", FieldType.TYPE_LONG))
                fields.Add(New TableField("CntErrors", FieldType.TYPE_LONG))
                ' Uses the same OleDbDate(DateTime.MinValue, True) default as agents.CreatedDate.
                fields.Add(New TableField("CreatedDate", FieldType.TYPE_DATETIME, OleDbDate(DateTime.MinValue, True)))
                CheckDBTable(DB.GetTableName(dbTables.ninja_autobackup), fields)

            End Sub

            ''' <summary>
            ''' Describes contact groups belonging to a scheme; ExternGUID is the only
            ''' TYPE_LONG_VARCHAR column on the OleDB side here.
            ''' </summary>
            Private Shared Sub contact_groups()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.TYPE_TEXT, "", True))
                fields.Add(New TableField("ExternGUID", FieldType.TYPE_LONG_VARCHAR))
                fields.Add(New TableField("SchemeGUID", FieldType.TYPE_TEXT))
                ' Unlike the other OleDB booleans, Persistent, ReadOnly and Expanded are declared
                ' without a "0" default.
                fields.Add(New TableField("Persistent", FieldType.TYPE_BOOL))
                fields.Add(New TableField("ReadOnly", FieldType.TYPE_BOOL))
                fields.Add(New TableField("Expanded", FieldType.TYPE_BOOL))
                fields.Add(New TableField("Designation", FieldType.TYPE_VARCHAR))
                ' CreatedDate here has no OleDbDate default, unlike the agents and autobackup
                ' tables.
                fields.Add(New TableField("CreatedDate", FieldType.TYPE_DATETIME))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TYPE_DATETIME))
                CheckDBTable(DB.GetTableName(dbTables.ninja_contact_groups), fields)

            End Sub

        End Class

    End Class
#End Region

End Class
