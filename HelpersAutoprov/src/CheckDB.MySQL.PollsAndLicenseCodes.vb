' Describes the expected column layouts of the poll, scheme, parameter, log and license-code
' tables and passes each layout to the shared MySQL table check. Each private shared routine
' builds an ArrayList of TableField entries in column order, resolves the table name with
' DB.GetTableName from an AutoprovConsts.dbTables value, and hands both to SQL2.CheckDBTable. In
' all lists except db_logs, the third TableField argument repeats the name of the entry added just
' before it, so the columns form one chain that starts at an entry with an empty string there. The
' routines share no state and none calls another, so their order does not matter; only
' ninja_keys_license_codes takes an argument, and it changes that table's layout.
Imports HelpersBrileVia
Imports HelpersBrileVia.SQL2.MySQL.CheckDB

Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Lays out the nine columns of the ninja_params table, chained from GUID through
            ''' RoboTimeStamp, with Deleted as the next-to-last column.
            ''' </summary>
            Private Shared Sub params()
                Dim fields As New ArrayList
                ' The sixth argument is True only on this first entry, as it is on the first entry
                ' of every list in this class; the empty third argument marks the head of the
                ' chain.
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.GUID, "GUID", False, "", False, False))
                fields.Add(New TableField("active", FieldType.boolean, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("paramsType", FieldType.int, "active", False, "", False, False))
                fields.Add(New TableField("lcid", FieldType.int2, "paramsType", False, "", False, False))
                fields.Add(New TableField("messageType", FieldType.int0, "lcid", False, "", False, False))
                fields.Add(New TableField("params", FieldType.text, "messageType", False, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.boolean, "params", False, "", False, False))
                ' This entry sets the fourth argument to True, as the RoboTimeStamp entries of
                ' schemes, db_logs and ninja_keys_license_codes do, whereas poll_counter and
                ' poll_incoming pass False for theirs.
                fields.Add(New TableField("RoboTimeStamp", FieldType.timestamp, "Deleted", True, "", False, False))


                ' The enum value is not used as the table name directly; DB.GetTableName maps it
                ' to the name that the check receives.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), fields)
            End Sub

            ''' <summary>
            ''' Lays out five columns for ninja_poll_requests; here the chain runs LICID, LCID,
            ''' SchemeGUID, AccountGUID, PollDate, and no GUID, Deleted or RoboTimeStamp column
            ''' exists.
            ''' </summary>
            Private Shared Sub poll_requests()
                Dim fields As New ArrayList
                ' This is the only list whose first, flagged entry is a varchar rather than a
                ' GUID; LICID also appears as a plain column in poll_incoming.
                fields.Add(New TableField("LICID", FieldType.varchar, "", False, "", True, False))
                fields.Add(New TableField("LCID", FieldType.int, "LICID", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.GUID, "LCID", False, "", False, False))
                fields.Add(New TableField("AccountGUID", FieldType.GUID, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("PollDate", FieldType.datetime, "AccountGUID", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), fields)
            End Sub

            ''' <summary>
            ''' Lays out five GUID and date columns for ninja_poll_reload, chained GUID, SchemeGUID,
            ''' PollActionID, AccountGUID, PollDateLimit.
            ''' </summary>
            Private Shared Sub poll_reload()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.GUID, "GUID", False, "", False, False))
                fields.Add(New TableField("PollActionID", FieldType.GUID, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("AccountGUID", FieldType.GUID, "PollActionID", False, "", False, False))
                fields.Add(New TableField("PollDateLimit", FieldType.datetime, "AccountGUID", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), fields)
            End Sub


            ''' <summary>
            ''' Lays out nine columns for ninja_poll_messages, from GUID through CreatedDate; unlike
            ''' params and schemes it has no Deleted or RoboTimeStamp entry.
            ''' </summary>
            Private Shared Sub poll_messages()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                fields.Add(New TableField("MessageEditorGUID", FieldType.GUID, "GUID", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.GUID, "MessageEditorGUID", False, "", False, False))
                fields.Add(New TableField("GroupGUID", FieldType.GUID, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("AccountGUID", FieldType.GUID, "GroupGUID", False, "", False, False))
                fields.Add(New TableField("PollMessageID", FieldType.GUID, "AccountGUID", False, "", False, False))
                fields.Add(New TableField("MessageLevel", FieldType.int0, "PollMessageID", False, "", False, False))
                fields.Add(New TableField("MessageDateLimit", FieldType.datetime, "MessageLevel", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.datetime, "MessageDateLimit", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), fields)
            End Sub

            ''' <summary>
            ''' Lays out five columns for ninja_poll_counter, a per-row PollCount with its creation
            ''' date and timestamp.
            ''' </summary>
            Private Shared Sub poll_counter()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.GUID, "GUID", False, "", False, False))
                ' PollCount is the only entry in this class that passes a number, 0, in the fifth
                ' position where every other entry passes an empty string.
                fields.Add(New TableField("PollCount", FieldType.bigint, "SchemeGUID", False, 0, False, False))
                fields.Add(New TableField("CreatedDate", FieldType.datetime, "PollCount", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.timestamp, "CreatedDate", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)
            End Sub

            ''' <summary>
            ''' Lays out five columns for ninja_poll_incoming, pairing a SchemeGUID with a LICID
            ''' value and a CreatedDate.
            ''' </summary>
            Private Shared Sub poll_incoming()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.GUID, "GUID", False, "", False, False))
                fields.Add(New TableField("LICID", FieldType.varchar, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.datetime, "LICID", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.timestamp, "CreatedDate", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_incoming), fields)
            End Sub

            ''' <summary>
            ''' Lays out the widest table, ninja_schemes, with 22 chained columns; inserting a
            ''' column in the middle means also changing the third argument of the entry after it,
            ''' so that entry names the new column and the chain stays unbroken.
            ''' </summary>
            Private Shared Sub schemes()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                fields.Add(New TableField("Description", FieldType.varchar, "GUID", False, "", False, False))
                fields.Add(New TableField("active", FieldType.boolean, "Description", False, "", False, False))
                fields.Add(New TableField("isBrand", FieldType.boolean, "active", False, "", False, False))
                fields.Add(New TableField("fetchUrlSequence", FieldType.int0, "isBrand", False, "", False, False))
                fields.Add(New TableField("phoneId", FieldType.varchar, "fetchUrlSequence", False, "", False, False))
                fields.Add(New TableField("disablePoll", FieldType.boolean, "phoneId", False, "", False, False))
                fields.Add(New TableField("priorPoll", FieldType.boolean, "disablePoll", False, "", False, False))
                fields.Add(New TableField("pollTimer", FieldType.int, "priorPoll", False, "", False, False))
                fields.Add(New TableField("pollIndex", FieldType.int0, "pollTimer", False, "", False, False))
                fields.Add(New TableField("brandId", FieldType.int3, "pollIndex", False, "", False, False))
                fields.Add(New TableField("setupTemplate", FieldType.longtext, "brandId", False, "", False, False))
                fields.Add(New TableField("ACSActive", FieldType.boolean, "setupTemplate", False, "", False, False))
                fields.Add(New TableField("ACSServer", FieldType.text, "ACSActive", False, "", False, False))
                fields.Add(New TableField("maxLicences", FieldType.int3, "ACSServer", False, "", False, False))
                fields.Add(New TableField("validUntil", FieldType.datetime, "maxLicences", False, "", False, False))
                fields.Add(New TableField("forceDisplayName", FieldType.boolean, "validUntil", False, "", False, False))
                fields.Add(New TableField("forceUsername", FieldType.boolean, "forceDisplayName", False, "", False, False))
                fields.Add(New TableField("forceAuthUsername", FieldType.boolean, "forceUsername", False, "", False, False))
                fields.Add(New TableField("forcePassword", FieldType.boolean, "forceAuthUsername", False, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.boolean, "forcePassword", False, "", False, False))
                ' As in params, Deleted comes just before the RoboTimeStamp entry, whose fourth
                ' argument is True.
                fields.Add(New TableField("RoboTimeStamp", FieldType.timestamp, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)
            End Sub

            ''' <summary>
            ''' Lays out seven columns for ninja_db_logs.
            ''' </summary>
            Private Shared Sub db_logs()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                ' Unlike every other list, each entry here passes an empty string as the third
                ' argument, so no column in this table names a predecessor.
                fields.Add(New TableField("agentGUID", FieldType.GUID, "", False, "", False, False))
                fields.Add(New TableField("callerFunction", FieldType.varchar, "", False, "", False, False))
                fields.Add(New TableField("dbTable", FieldType.GUID, "", False, "", False, False))
                fields.Add(New TableField("sqlQuery", FieldType.text, "", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.datetime, "", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.timestamp, "", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), fields)
            End Sub

            ''' <summary>
            ''' Lays out ninja_keys_license_codes in one of two shapes chosen by useInternRequest:
            ''' with True the list holds 24 entries (GUID, the four customer and shop GUIDs, then
            ''' the 19 shared columns), with False it holds 20 (GUID, then the same 19).
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes(ByVal useInternRequest As Boolean)
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.GUID, "", False, "", True, False))
                ' These four GUID columns are added only for the True case and always sit directly
                ' after GUID in the chain.
                If useInternRequest Then
                    fields.Add(New TableField("CustomerGUID", FieldType.GUID, "GUID", False, "", False, False))
                    fields.Add(New TableField("ShopCustomerGUID", FieldType.GUID, "CustomerGUID", False, "", False, False))
                    fields.Add(New TableField("ShopInvoiceGUID", FieldType.GUID, "ShopCustomerGUID", False, "", False, False))
                    fields.Add(New TableField("ShopArticleGUID", FieldType.GUID, "ShopInvoiceGUID", False, "", False, False))
                End If
                ' The third argument is picked with If() so CustomerNumber follows ShopArticleGUID
                ' when the shop columns exist and GUID otherwise; for example, useInternRequest =
                ' False yields the chain GUID, CustomerNumber, InvoiceNumber, with no reference to
                ' a column that was never added.
                fields.Add(New TableField("CustomerNumber", FieldType.GUID, If(useInternRequest, "ShopArticleGUID", "GUID"), False, "", False, False))
                ' From here on every entry is added in both cases, so the rest of the chain is the
                ' same for either layout.
                fields.Add(New TableField("InvoiceNumber", FieldType.GUID, "CustomerNumber", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.GUID, "InvoiceNumber", False, "", False, False))
                fields.Add(New TableField("BrandID", FieldType.GUID, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("RequestedOn", FieldType.datetime, "BrandID", False, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.longtext, "RequestedOn", False, "", False, False))
                fields.Add(New TableField("LicenseCounter", FieldType.int3, "LicenseKey", False, "", False, False))
                fields.Add(New TableField("Factor", FieldType.float, "LicenseCounter", False, "", False, False))
                fields.Add(New TableField("IsActive", FieldType.boolean, "Factor", False, "", False, False))
                fields.Add(New TableField("IsTestKey", FieldType.boolean, "IsActive", False, "", False, False))
                fields.Add(New TableField("LicenseDate", FieldType.datetime, "IsTestKey", False, "", False, False))
                fields.Add(New TableField("ValidUntil", FieldType.datetime, "LicenseDate", False, "", False, False))
                fields.Add(New TableField("Firstname", FieldType.text, "ValidUntil", False, "", False, False))
                fields.Add(New TableField("Lastname", FieldType.text, "Firstname", False, "", False, False))
                fields.Add(New TableField("Company", FieldType.text, "Lastname", False, "", False, False))
                fields.Add(New TableField("CustomerNumber2", FieldType.GUID, "Company", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.datetime, "CustomerNumber2", False, "", False, False))
                fields.Add(New TableField("ChangedDate", FieldType.datetime, "CreatedDate", False, "", False, False))
                ' RoboTimeStamp closes the chain and, like its counterparts in params, schemes and
                ' db_logs, passes True as the fourth argument.
                fields.Add(New TableField("RoboTimeStamp", FieldType.timestamp, "ChangedDate", True, "", False, False))

                ' The same table name is used for both layouts, so the choice of useInternRequest
                ' decides which column set is checked against that one table.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes), fields)
            End Sub

        End Class
    End Class
End Class
