' Declares the expected column layout for a group of license-code, xwcg and license-request
' tables. Each private shared sub builds a local ArrayList of TableField descriptors in column
' order, then passes it to HelpersBrileVia.SQL2.CheckDBTable together with the table name that
' DB.GetTableName resolves from an AutoprovConsts.dbTables entry. The subs share no state and none
' calls another, so they can run in any order. Each touches only its own list and its own table.
' The class is nested in Queries.CheckDB and inherits the MySQL CheckDB base from the imported
' helper namespace.
Imports HelpersBrileVia.SQL2.MySQL
Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Phone-id table layout. After GUID, every column up to LastVersionUpdate passes, as
            ''' its third TableField argument, the name of the column added just before it. For
            ''' example, MD5 passes "PhoneId" and WinUser passes "LocalIP". CreatedDate and
            ''' RoboTimeStamp pass an empty string there instead.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_phoneids()
                Dim fields As New ArrayList
                ' In every table in this class, GUID is the only field built with the sixth
                ' argument True; all other fields pass False. The seventh argument is False for
                ' every field here.
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("LicenseKey", FieldType.Int, "GUID", False, "", False, False))
                fields.Add(New TableField("PhoneId", FieldType.Long, "LicenseKey", False, "", False, False))
                fields.Add(New TableField("MD5", FieldType.String, "PhoneId", False, "", False, False))
                fields.Add(New TableField("PhoneStatus", FieldType.VarChar, "MD5", False, "", False, False))
                fields.Add(New TableField("SoftwareVersion", FieldType.Int, "PhoneStatus", False, "", False, False))
                fields.Add(New TableField("LocalIP", FieldType.Int, "SoftwareVersion", False, "", False, False))
                fields.Add(New TableField("WinUser", FieldType.Long, "LocalIP", False, "", False, False))
                fields.Add(New TableField("LastVersionUpdate", FieldType.DateTime, "WinUser", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, "", False, False))
                ' RoboTimeStamp passes False as its fourth argument in this table, the logs table
                ' and the deletes table. The other tables in this class pass True there.
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", False, "", False, False))

                ' The list is only handed over at this call, so any new column must be added to it
                ' before this line. The table name comes from DB.GetTableName rather than a
                ' literal, so renaming the constant changes which table is checked.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids), fields)
            End Sub

            ''' <summary>
            ''' Params table layout. Unlike the phone-id table, the chain of third arguments runs
            ''' through every column after GUID, including CreatedDate and RoboTimeStamp. Each of
            ''' these names its predecessor.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_params()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("LicenseCodeGUID", FieldType.String, "GUID", False, "", False, False))
                ' Params is LongText, so arbitrarily long parameter text is stored against the
                ' LicenseCodeGUID string.
                fields.Add(New TableField("Params", FieldType.LongText, "LicenseCodeGUID", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "Params", False, "", False, False))
                ' This is the only RoboTimeStamp in the class that combines a non-empty third
                ' argument ("CreatedDate") with a True fourth argument.
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "CreatedDate", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params), fields)

            End Sub

            ''' <summary>
            ''' Logs table layout, following the phone-id pattern. Each column from LicenseKey
            ''' through ReasonString names the previous one as its third argument, while CreatedDate
            ''' and RoboTimeStamp leave it empty. Note that SoftwareVersion comes before PhoneStatus
            ''' here, which is the reverse of the phone-id table.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_logs()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("LicenseKey", FieldType.Int, "GUID", False, "", False, False))
                fields.Add(New TableField("PhoneId", FieldType.Long, "LicenseKey", False, "", False, False))
                fields.Add(New TableField("SoftwareVersion", FieldType.Int, "PhoneId", False, "", False, False))
                fields.Add(New TableField("PhoneStatus", FieldType.VarChar, "SoftwareVersion", False, "", False, False))
                ' Reason is declared with FieldType.Bool, and its free-text counterpart
                ' ReasonString follows it as LongText.
                fields.Add(New TableField("Reason", FieldType.Bool, "PhoneStatus", False, "", False, False))
                fields.Add(New TableField("ReasonString", FieldType.LongText, "Reason", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", False, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs), fields)
            End Sub

            ''' <summary>
            ''' Deletes table layout. It holds a PhoneIdGUID string together with LicenseKey (Int)
            ''' and PhoneId (Long), typed the same as in the phone-id table. DeletedDate takes the
            ''' place that CreatedDate has in the other tables.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_phoneids_deletes()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("PhoneIdGUID", FieldType.String, "GUID", False, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.Int, "PhoneIdGUID", False, "", False, False))
                fields.Add(New TableField("PhoneId", FieldType.Long, "LicenseKey", False, "", False, False))
                ' DeletedDate and RoboTimeStamp pass an empty third argument, so the chain of
                ' predecessor names ends at PhoneId.
                fields.Add(New TableField("DeletedDate", FieldType.DateTime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", False, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids_deletes), fields)
            End Sub

            ''' <summary>
            ''' The sub is named xwcg_params, but the table constant it uses is ninja_xwcg_params.
            ''' From this table on, every field passes an empty string as its third argument.
            ''' </summary>
            Private Shared Sub xwcg_params()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                ' Sequence is stored as LongText rather than a numeric type.
                fields.Add(New TableField("Sequence", FieldType.LongText, "", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_params), fields)
            End Sub

            ''' <summary>
            ''' Modules table layout. paramsGUID is a plain String column, and LICID uses BigInt,
            ''' the only BigInt in this class. As with params, the table constant carries the ninja_
            ''' prefix that the sub name lacks.
            ''' </summary>
            Private Shared Sub xwcg_modules()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("paramsGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("LICID", FieldType.BigInt, "", False, "", False, False))
                fields.Add(New TableField("moduleId", FieldType.Bool, "", False, "", False, False))
                fields.Add(New TableField("moduleName", FieldType.Long, "", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_modules), fields)
            End Sub


            ''' <summary>
            ''' Customers table layout. IsActive is declared LongInt and Company LongText, alongside
            ''' the usual GUID, CreatedDate and RoboTimeStamp columns.
            ''' </summary>
            Private Shared Sub ninja_keys_request_customers()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("IsActive", FieldType.LongInt, "", False, "", False, False))
                fields.Add(New TableField("Company", FieldType.LongText, "", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_customers), fields)
            End Sub

            ''' <summary>
            ''' License-request table layout. CustomerGUID and SchemeGUID are String columns.
            ''' LicenseKey is a String here, whereas the license-code tables above declare it Int,
            ''' so values moving between the two kinds of table are typed differently.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("CustomerGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.String, "", False, "", False, False))
                ' Salt and BrandID appear only in this request table. The history and calculation
                ' tables below omit both.
                fields.Add(New TableField("Salt", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("BrandID", FieldType.Bool, "", False, "", False, False))
                fields.Add(New TableField("InvoiceNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("CustomerNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("Quantity", FieldType.Bool, "", False, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license), fields)
            End Sub

            ''' <summary>
            ''' History table layout. It has the same columns as the license-request table, except
            ''' that Salt and BrandID are dropped and RequestType (FieldType.Bool) is added after
            ''' SchemeGUID.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_history()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("CustomerGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("RequestType", FieldType.Bool, "", False, "", False, False))
                fields.Add(New TableField("InvoiceNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("CustomerNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("Quantity", FieldType.Bool, "", False, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.DateTime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_history), fields)
            End Sub


            ''' <summary>
            ''' Calculation table layout. It keeps the customer, scheme, invoice and key columns and
            ''' adds UnitPrice (Decimal), CalculationDays (VarChar) and CalculationMonth (Date). It
            ''' has no CreatedDate, so RoboTimeStamp is its only time-stamp column.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("CustomerGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("InvoiceNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("CustomerNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("UnitPrice", FieldType.Decimal, "", False, "", False, False))
                fields.Add(New TableField("Quantity", FieldType.Bool, "", False, "", False, False))
                fields.Add(New TableField("CalculationDays", FieldType.VarChar, "", False, "", False, False))
                ' CalculationMonth uses FieldType.Date, which in this class appears only here and
                ' in the updates table.
                fields.Add(New TableField("CalculationMonth", FieldType.Date, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation), fields)
            End Sub

            ''' <summary>
            ''' Calculation-updates table layout. It has the calculation table's columns minus
            ''' UnitPrice and CalculationDays, and likewise has no CreatedDate.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_updates()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.String, "", False, "", True, False))
                fields.Add(New TableField("CustomerGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("InvoiceNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("CustomerNumber", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.String, "", False, "", False, False))
                fields.Add(New TableField("Quantity", FieldType.Bool, "", False, "", False, False))
                fields.Add(New TableField("CalculationMonth", FieldType.Date, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.TimeStamp, "", True, "", False, False))
                ' This is the last table in this class. Like the others, its list ends with
                ' RoboTimeStamp, and it is passed unchanged to CheckDBTable.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_updates), fields)
            End Sub

        End Class
    End Class
End Class
