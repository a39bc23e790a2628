' Declares the expected column layout for a group of tables and has each table checked against it.
' Each private shared routine fills a fresh ArrayList with TableField entries, one per column in
' the order listed. It then passes that list, with a table name from DB.GetTableName, to
' SQL2.CheckDBTable. The routines share no state and read only constants, so they can run in any
' order and more than once. Column types come from the FieldType enumeration, and defaults are
' written as strings, such as "0" for flags and counters.
Imports HelpersAutoprov.AutoprovConsts
Imports HelpersBrileVia.SQL2.OleDB.CheckDB
Imports HelpersBrileVia

Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB

#Region "struct"

            ''' <summary>
            ''' Describes the contact table: names, company and address data, four phone slots, an
            ''' account slot and two date-time stamps. To change the layout, add, remove or edit a
            ''' TableField here, because this whole list is what CheckDBTable receives.
            ''' </summary>
            Private Shared Sub contacts()

                Dim c As New ArrayList
                ' GUID is the only column in each table here that gets a fourth argument of True,
                ' with an empty-string default. Every routine below opens the same way, so a new
                ' table should follow this pattern.
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                c.Add(New TableField("ExternGUID", FieldType.feSTRING50))
                c.Add(New TableField("SchemeGUID", FieldType.feSTRING40))
                c.Add(New TableField("GroupGUID", FieldType.feSTRING40))
                c.Add(New TableField("Persistent", FieldType.feBOOL))
                c.Add(New TableField("ReadOnly", FieldType.feBOOL))
                c.Add(New TableField("Firstname", FieldType.feSTRING))
                c.Add(New TableField("Lastname", FieldType.feSTRING))
                c.Add(New TableField("Company", FieldType.feMEMOTEXT))
                c.Add(New TableField("Position", FieldType.feSTRING))
                c.Add(New TableField("Email", FieldType.feMEMOTEXT))
                c.Add(New TableField("WebSite", FieldType.feMEMOTEXT))
                c.Add(New TableField("Street", FieldType.feSTRING))
                c.Add(New TableField("Zip", FieldType.feINT))
                c.Add(New TableField("City", FieldType.feSTRING))
                c.Add(New TableField("Country", FieldType.feSTRING))
                c.Add(New TableField("SDI", FieldType.feDOUBLE))
                c.Add(New TableField("Phone1", FieldType.feSTRING))
                c.Add(New TableField("Phone2", FieldType.feSTRING))
                c.Add(New TableField("Phone3", FieldType.feSTRING))
                c.Add(New TableField("Phone4", FieldType.feSTRING))
                c.Add(New TableField("Entity", FieldType.feSTRING))
                c.Add(New TableField("AccountSlot", FieldType.feLONG))
                c.Add(New TableField("IsPresenceRelevant", FieldType.feBOOL))
                c.Add(New TableField("Remark", FieldType.feMEMOTEXT))
                c.Add(New TableField("CreatedDate", FieldType.feDATETIME))
                c.Add(New TableField("RoboTimeStamp", FieldType.feDATETIME))

                ' The enum member picks the table, and DB.GetTableName turns it into the name used
                ' in the database, so the list above holds only column definitions and no table
                ' name.
                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_contacts), c)
            End Sub

            ''' <summary>
            ''' Describes the stored-file table, which keeps the file content in a binary memo
            ''' column next to the file's name and size.
            ''' </summary>
            Private Shared Sub files()

                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                c.Add(New TableField("SchemeGUID", FieldType.feSTRING40))
                c.Add(New TableField("FileName", FieldType.feSTRING))
                ' FileSize uses the big-integer type with default "0", so a row without a size
                ' reads as zero.
                c.Add(New TableField("FileSize", FieldType.feBIGINT, "0"))
                c.Add(New TableField("FileBytes", FieldType.feMEMOBIN))
                ' The CreatedDate default is not a literal but the string that Common.OleDbDate
                ' builds from Date.MinValue, so its format depends on that helper. The logs
                ' routine reuses the same call.
                c.Add(New TableField("CreatedDate", FieldType.feDATETIME, Common.OleDbDate(Date.MinValue, True)))
                c.Add(New TableField("RoboTimeStamp", FieldType.feDATETIME))

                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_files), c)
            End Sub

            ''' <summary>
            ''' Describes the form table, where width, height, positioning and formType are long
            ''' integers that default to "0".
            ''' </summary>
            Private Shared Sub forms()

                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                ' Flags in these tables are booleans with default "0", so a row inserted without
                ' the flag reads as false. Deleted uses the same declaration wherever it appears.
                c.Add(New TableField("isActive", FieldType.feBOOL, "0"))
                c.Add(New TableField("formType", FieldType.feLONG, "0"))
                c.Add(New TableField("description", FieldType.feSTRING))
                c.Add(New TableField("content", FieldType.feMEMOTEXT))
                c.Add(New TableField("width", FieldType.feLONG, "0"))
                c.Add(New TableField("height", FieldType.feLONG, "0"))
                c.Add(New TableField("positioning", FieldType.feLONG, "0"))
                c.Add(New TableField("Deleted", FieldType.feBOOL, "0"))
                c.Add(New TableField("RoboTimeStamp", FieldType.feDATETIME))

                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_forms), c)
            End Sub

            ''' <summary>
            ''' Describes the group table, which is linked to a scheme by SchemeGUID and carries
            ''' priorPoll, pollIndex and free-form params text.
            ''' </summary>
            Private Shared Sub groups()

                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                c.Add(New TableField("SchemeGUID", FieldType.feSTRING40))
                c.Add(New TableField("active", FieldType.feBOOL, "0"))
                c.Add(New TableField("description", FieldType.feSTRING, "0"))
                c.Add(New TableField("priorPoll", FieldType.feBOOL, "0"))
                c.Add(New TableField("pollIndex", FieldType.feLONG, "0"))
                c.Add(New TableField("params", FieldType.feMEMOTEXT))
                c.Add(New TableField("Deleted", FieldType.feBOOL, "0"))
                c.Add(New TableField("RoboTimeStamp", FieldType.feDATETIME))

                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_groups), c)
            End Sub

            ''' <summary>
            ''' Describes the log table. Most request-related columns are 40-wide strings, while
            ''' responseParams is a memo text column for longer content.
            ''' </summary>
            Private Shared Sub logs()

                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                c.Add(New TableField("schemeGUID", FieldType.feSTRING40))
                c.Add(New TableField("accountGUID", FieldType.feSTRING40))
                c.Add(New TableField("reqID", FieldType.feSTRING40))
                c.Add(New TableField("reqLIC", FieldType.feSTRING40))
                c.Add(New TableField("reqLCID", FieldType.feSTRING40))
                c.Add(New TableField("LicenseKey", FieldType.feSTRING40))
                c.Add(New TableField("VersionID", FieldType.feSTRING40))
                c.Add(New TableField("windowsUser", FieldType.feSTRING40))
                c.Add(New TableField("LocalIP", FieldType.feSTRING40))
                c.Add(New TableField("reqDisplayName", FieldType.feSTRING))
                c.Add(New TableField("reqUsername", FieldType.feSTRING))
                c.Add(New TableField("reqAuthUsername", FieldType.feSTRING))
                c.Add(New TableField("reqPassword", FieldType.feSTRING))
                c.Add(New TableField("reqIntUsername", FieldType.feSTRING))
                c.Add(New TableField("reqIntPassword", FieldType.feSTRING))
                c.Add(New TableField("errorIndex", FieldType.feLONG, "0"))
                c.Add(New TableField("responseParams", FieldType.feMEMOTEXT))
                ' Uses the same OleDbDate-based default as the files table, so both tables get an
                ' identical default creation date.
                c.Add(New TableField("CreatedDate", FieldType.feDATETIME, Common.OleDbDate(Date.MinValue, True)))
                c.Add(New TableField("Deleted", FieldType.feBOOL, "0"))
                c.Add(New TableField("RoboTimeStamp", FieldType.feDATETIME))

                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_logs), c)
            End Sub

            ''' <summary>
            ''' Describes the message editor table, which holds the message text together with its
            ''' size, border, modality, fade and position settings.
            ''' </summary>
            Private Shared Sub message_editor()

                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                c.Add(New TableField("Message", FieldType.feMEMOTEXT))
                ' Width and Height are doubles defaulting to 300 and 200, so a row created without
                ' sizes gets a 300 by 200 size. FadeInMS and Position default to 0.
                c.Add(New TableField("Width", FieldType.feDOUBLE, "300"))
                c.Add(New TableField("Height", FieldType.feDOUBLE, "200"))
                c.Add(New TableField("Modal", FieldType.feBOOL, "0"))
                c.Add(New TableField("FadeInMS", FieldType.feDOUBLE, "0"))
                c.Add(New TableField("FormBorder", FieldType.feBOOL, "0"))
                c.Add(New TableField("Position", FieldType.feDOUBLE, "0"))
                c.Add(New TableField("TopMost", FieldType.feBOOL, "0"))

                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_message_editor), c)
            End Sub

            ''' <summary>
            ''' Describes the message table. Each message has a type, an LCID integer and a
            ''' messageId, and its body is stored in the messageXML text column.
            ''' </summary>
            Private Shared Sub messages()

                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                c.Add(New TableField("active", FieldType.feBOOL, "0"))
                c.Add(New TableField("messageType", FieldType.feLONG, "0"))
                ' LCID has no default argument, unlike messageType and messageId, which default to
                ' "0".
                c.Add(New TableField("LCID", FieldType.feINT))
                c.Add(New TableField("messageId", FieldType.feLONG, "0"))
                c.Add(New TableField("messageXML", FieldType.feMEMOTEXT))
                c.Add(New TableField("Deleted", FieldType.feBOOL, "0"))
                c.Add(New TableField("RoboTimeStamp", FieldType.feDATETIME))

                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_messages), c)
            End Sub

            ''' <summary>
            ''' Describes the params table, keyed by GUID like the others and linked by SchemeGUID,
            ''' which holds params text per lcid and messageType.
            ''' </summary>
            Private Shared Sub params()

                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldType.feSTRING40, "", True))
                c.Add(New TableField("SchemeGUID", FieldType.feSTRING40))
                c.Add(New TableField("active", FieldType.feBOOL, "0"))
                ' paramsType is declared boolean with default "0", so it can hold only two values,
                ' unlike messageType in the same table, which is a long.
                c.Add(New TableField("paramsType", FieldType.feBOOL, "0"))
                c.Add(New TableField("lcid", FieldType.feINT))
                c.Add(New TableField("messageType", FieldType.feLONG, "0"))
                c.Add(New TableField("params", FieldType.feMEMOTEXT))
                c.Add(New TableField("Deleted", FieldType.feBOOL, "0"))
                c.Add(New TableField("RoboTimeStamp", FieldType.feDATETIME))

                ' As in every routine here, CheckDBTable is called as a statement, so this routine
                ' returns nothing and inspects no result.
                SQL2.CheckDBTable(DB.GetTableName(dbTables.ninja_params), c)
            End Sub

#End Region

        End Class
    End Class
End Class
