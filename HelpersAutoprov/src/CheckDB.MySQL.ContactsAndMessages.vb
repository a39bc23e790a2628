' Declares the expected column layout of seven tables inside a partial nested MySQL class that
' inherits HelpersBrileVia.SQL2.MySQL.CheckDB. Each private shared sub builds an ArrayList of
' TableField entries in column order. It then hands that list to SQL2.CheckDBTable, together with
' a table name looked up through DB.GetTableName from an AutoprovConsts.dbTables value. The subs
' keep no shared fields, and each builds its own list. Only the logs sub issues SQL of its own:
' two ALTER TABLE statements whose failures are swallowed before its table check runs.
Imports HelpersBrileVia

Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Contacts table with 27 entries, from GUID through RoboTimeStamp. Phone1 to Phone4
            ''' are four separate columns, each naming the one before it. Adding a fifth phone
            ''' therefore means a new entry whose third argument is "Phone4", and Entity's third
            ''' argument then changes to the new name.
            ''' </summary>
            Private Shared Sub contacts()
                ' The ArrayList keeps the TableField objects in the order they are added, and that
                ' order matches the chain formed by the third arguments.
                Dim fields As New ArrayList
                ' In every list in this class, the third argument names the field listed just
                ' before it and is empty for the first. The sixth argument is True only on GUID,
                ' and the fourth is True only on RoboTimeStamp. A column inserted mid-list names
                ' its predecessor, and the entry after it must then name the new column, so the
                ' chain stays unbroken.
                fields.Add(New TableField("GUID", FieldType.tString, "", False, "", True, False))
                fields.Add(New TableField("ExternGUID", FieldType.tURIReference, "GUID", False, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldType.tString, "ExternGUID", False, "", False, False))
                fields.Add(New TableField("GroupGUID", FieldType.tString, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("Persistent", FieldType.tBoolean, "GroupGUID", False, "", False, False))
                fields.Add(New TableField("ReadOnly", FieldType.tBoolean, "Persistent", False, "", False, False))
                fields.Add(New TableField("Firstname", FieldType.tNVARCHAR, "ReadOnly", False, "", False, False))
                fields.Add(New TableField("Lastname", FieldType.tNVARCHAR, "Firstname", False, "", False, False))
                fields.Add(New TableField("Company", FieldType.tText, "Lastname", False, "", False, False))
                fields.Add(New TableField("Position", FieldType.tNVARCHAR, "Company", False, "", False, False))
                fields.Add(New TableField("Email", FieldType.tText, "Position", False, "", False, False))
                fields.Add(New TableField("WebSite", FieldType.tText, "Email", False, "", False, False))
                fields.Add(New TableField("Street", FieldType.tNVARCHAR, "WebSite", False, "", False, False))
                fields.Add(New TableField("Zip", FieldType.tLong, "Street", False, "", False, False))
                fields.Add(New TableField("City", FieldType.tNVARCHAR, "Zip", False, "", False, False))
                fields.Add(New TableField("Country", FieldType.tNVARCHAR, "City", False, "", False, False))
                fields.Add(New TableField("SDI", FieldType.tTINYINT, "Country", False, "", False, False))
                fields.Add(New TableField("Phone1", FieldType.tNVARCHAR, "SDI", False, "", False, False))
                fields.Add(New TableField("Phone2", FieldType.tNVARCHAR, "Phone1", False, "", False, False))
                fields.Add(New TableField("Phone3", FieldType.tNVARCHAR, "Phone2", False, "", False, False))
                fields.Add(New TableField("Phone4", FieldType.tNVARCHAR, "Phone3", False, "", False, False))
                fields.Add(New TableField("Entity", FieldType.tNVARCHAR, "Phone4", False, "", False, False))
                fields.Add(New TableField("AccountSlot", FieldType.tTINYINT, "Entity", False, "", False, False))
                fields.Add(New TableField("IsPresenceRelevant", FieldType.tBoolean, "AccountSlot", False, "", False, False))
                fields.Add(New TableField("Remark", FieldType.tText, "IsPresenceRelevant", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.tDate, "Remark", False, "", False, False))
                ' RoboTimeStamp comes last here and in every list except message_editor, and it is
                ' the only entry whose fourth argument is True.
                fields.Add(New TableField("RoboTimeStamp", FieldType.tTimeStamp, "CreatedDate", True, "", False, False))
                ' The table name comes from DB.GetTableName with an enum value rather than a
                ' literal, so the physical name is decided by that lookup and not in this file.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), fields)
            End Sub

            ''' <summary>
            ''' Files table of 7 entries. FileBytes is a tBlob placed after FileSize (tBigInt), so
            ''' the stored bytes and their recorded size are separate columns that nothing here
            ''' keeps in step.
            ''' </summary>
            Private Shared Sub files()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.tString, "", False, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.tString, "GUID", False, "", False, False))
                fields.Add(New TableField("FileName", FieldType.tNVARCHAR, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("FileSize", FieldType.tBigInt, "FileName", False, "", False, False))
                fields.Add(New TableField("FileBytes", FieldType.tBlob, "FileSize", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.tDate, "FileBytes", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.tTimeStamp, "CreatedDate", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), fields)
            End Sub

            ''' <summary>
            ''' Forms table of 10 entries. Unlike contacts and files, it has a Deleted flag just
            ''' before RoboTimeStamp.
            ''' </summary>
            Private Shared Sub forms()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.tString, "", False, "", True, False))
                fields.Add(New TableField("isActive", FieldType.tBoolean, "GUID", False, "", False, False))
                fields.Add(New TableField("formType", FieldType.tTINYINT, "isActive", False, "", False, False))
                fields.Add(New TableField("description", FieldType.tNVARCHAR, "formType", False, "", False, False))
                fields.Add(New TableField("content", FieldType.tText, "description", False, "", False, False))
                fields.Add(New TableField("width", FieldType.tInteger, "content", False, "", False, False))
                fields.Add(New TableField("height", FieldType.tInteger, "width", False, "", False, False))
                fields.Add(New TableField("positioning", FieldType.tTINYINT, "height", False, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.tBoolean, "positioning", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.tTimeStamp, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), fields)

            End Sub

            ''' <summary>
            ''' Groups table of 9 entries. Like forms, it ends with Deleted and then RoboTimeStamp,
            ''' and params is a tText column placed after pollIndex.
            ''' </summary>
            Private Shared Sub groups()
                Dim fields As New ArrayList

                fields.Add(New TableField("GUID", FieldType.tString, "", False, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldType.tString, "GUID", False, "", False, False))
                fields.Add(New TableField("active", FieldType.tBoolean, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("description", FieldType.tNVARCHAR, "active", False, "", False, False))
                fields.Add(New TableField("priorPoll", FieldType.tBoolean, "description", False, "", False, False))
                fields.Add(New TableField("pollIndex", FieldType.tTINYINT, "priorPoll", False, "", False, False))
                fields.Add(New TableField("params", FieldType.tText, "pollIndex", False, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.tBoolean, "params", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.tTimeStamp, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), fields)

            End Sub

            ''' <summary>
            ''' Logs table of 21 entries. This is the only sub that runs SQL statements directly
            ''' before calling CheckDBTable.
            ''' </summary>
            Private Shared Sub logs()
                ' The name is resolved once and reused by both ALTER statements and the final
                ' check, so all three act on the same table.
                Dim tbl As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_logs)
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.tString, "", False, "", True, False))
                fields.Add(New TableField("schemeGUID", FieldType.tString, "GUID", False, "", False, False))
                fields.Add(New TableField("accountGUID", FieldType.tString, "SchemeGUID", False, "", False, False))
                fields.Add(New TableField("reqID", FieldType.tString, "accountGUID", False, "", False, False))
                fields.Add(New TableField("reqLIC", FieldType.tNVARCHAR, "reqID", False, "", False, False))
                fields.Add(New TableField("reqLCID", FieldType.tString, "reqLIC", False, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldType.tString, "reqLCID", False, "", False, False))
                fields.Add(New TableField("VersionID", FieldType.tString, "LicenseKey", False, "", False, False))
                fields.Add(New TableField("WindowsUser", FieldType.tNVARCHAR, "VersionID", False, "", False, False))
                fields.Add(New TableField("LocalIP", FieldType.tString, "WindowsUser", False, "", False, False))
                fields.Add(New TableField("reqDisplayName", FieldType.tNVARCHAR, "LocalIP", False, "", False, False))
                fields.Add(New TableField("reqUsername", FieldType.tNVARCHAR, "reqDisplayName", False, "", False, False))
                fields.Add(New TableField("reqAuthUsername", FieldType.tNVARCHAR, "reqUsername", False, "", False, False))
                fields.Add(New TableField("reqPassword", FieldType.tNVARCHAR, "reqAuthUsername", False, "", False, False))
                fields.Add(New TableField("reqIntUsername", FieldType.tNVARCHAR, "reqPassword", False, "", False, False))
                fields.Add(New TableField("reqIntPassword", FieldType.tNVARCHAR, "reqIntUsername", False, "", False, False))
                fields.Add(New TableField("errorIndex", FieldType.tTINYINT, "reqIntPassword", False, "", False, False))
                fields.Add(New TableField("responseParams", FieldType.tText, "errorIndex", False, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldType.tDate, "responseParams", False, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.tBoolean, "CreatedDate", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.tTimeStamp, "Deleted", True, "", False, False))

                Try
                    ' Through String.Format this becomes "ALTER TABLE <tbl> MODIFY reqLIC
                    ' VARCHAR(255) NOT NULL DEFAULT '';", which sets reqLIC's type, nullability
                    ' and default before the table check. Any exception, such as the table or
                    ' column not existing yet, is caught and ignored, so the steps after it still
                    ' run.
                    Dim strSqlquery As String = String.Format("ALTER TABLE {0} MODIFY {1} {2} NOT NULL DEFAULT '';", tbl, "reqLIC", "VARCHAR(255)")
                    SQL2.ExecuteCommand(strSqlquery)
                Catch ex As Exception
                End Try
                Try
                    ' Runs after the MODIFY and before CheckDBTable, and drops an index named reqID;
                    ' the column and its values stay. A failure here, such as there being no such
                    ' index, is swallowed the same way.
                    Dim strSqlquery As String = String.Format("ALTER TABLE {0} DROP INDEX reqID;", tbl)
                    SQL2.ExecuteCommand(strSqlquery)
                Catch ex As Exception
                End Try

                ' Runs whether or not either ALTER succeeded, because both Try blocks swallow
                ' their exceptions. Whatever state those statements left the table in is what this
                ' check receives.
                SQL2.CheckDBTable(tbl, fields)

            End Sub

            ''' <summary>
            ''' Message editor table of 9 entries ending at TopMost. It has neither Deleted nor
            ''' RoboTimeStamp, so no entry in this list has its fourth argument set to True.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.tString, "", False, "", True, False))
                fields.Add(New TableField("Message", FieldType.tText, "GUID", False, "", False, False))
                fields.Add(New TableField("Width", FieldType.tInteger, "Message", False, "", False, False))
                fields.Add(New TableField("Height", FieldType.tInteger, "Width", False, "", False, False))
                fields.Add(New TableField("Modal", FieldType.tBoolean, "Height", False, "", False, False))
                ' FadeInMS is declared as tSHORT, a narrower type than the tInteger used for Width
                ' and Height above it.
                fields.Add(New TableField("FadeInMS", FieldType.tSHORT, "Modal", False, "", False, False))
                fields.Add(New TableField("FormBorder", FieldType.tBoolean, "FadeInMS", False, "", False, False))
                fields.Add(New TableField("Position", FieldType.tTINYINT, "FormBorder", False, "", False, False))
                fields.Add(New TableField("TopMost", FieldType.tBoolean, "Position", False, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), fields)

            End Sub


            ''' <summary>
            ''' Messages table of 8 entries. LCID is a tLong and messageId a tMEDIUMINT, and
            ''' messageXML follows messageId in the chain before Deleted and RoboTimeStamp close the
            ''' list.
            ''' </summary>
            Private Shared Sub messages()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldType.tString, "", False, "", True, False))
                fields.Add(New TableField("active", FieldType.tBoolean, "GUID", False, "", False, False))
                fields.Add(New TableField("messageType", FieldType.tTINYINT, "active", False, "", False, False))
                fields.Add(New TableField("LCID", FieldType.tLong, "messageType", False, "", False, False))
                fields.Add(New TableField("messageId", FieldType.tMEDIUMINT, "LCID", False, "", False, False))
                fields.Add(New TableField("messageXML", FieldType.tText, "messageId", False, "", False, False))
                fields.Add(New TableField("Deleted", FieldType.tBoolean, "messageXML", False, "", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldType.tTimeStamp, "Deleted", True, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), fields)
            End Sub

        End Class
    End Class


End Class
