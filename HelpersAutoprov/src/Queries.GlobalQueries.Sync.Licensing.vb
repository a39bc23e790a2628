' Reads and writes the licensing and poll tables. Every query is built as SQL text through SQL2.
' GlobalQueries assembles poll configuration as a cascade: active schemes limit groups, groups
' limit accounts, and scheme GUIDs also limit reloads and messages, whose rows in turn pick the
' message editor entries. It also extracts per-brand salts from params rows and loads all
' profiles. Sync pulls license-code rows changed after a timestamp, saves received rows keyed by
' GUID, and removes phone IDs together with their log rows. Licensing finds license keys by scheme
' and either of two phone IDs, and rewrites stored phone IDs and their MD5 values; its values pass
' through EscapeSqlValue before being placed in quotes.
Imports System.Text
Imports HelpersBrileVia

Partial Public Class Queries
    Partial Public Class GlobalQueries

        ''' <summary>
        ''' Returns a DataSet of six tables. Each later filter is built from GUIDs read by an
        ''' earlier query, so the queries must run in this order. The tables are renamed after being
        ''' added, so callers read them as PollSchemes, PollGroups, PollAccounts, PollReloads,
        ''' PollMessages and PollMessageEditor rather than by their source table names.
        ''' </summary>
        Public Shared Function GetPollData() As DataSet
            Dim ds As New DataSet("PollData")

            Dim fieldList As String, sqlFilter As String
            'schemes
            fieldList = "GUID, pollIndex, priorPoll, pollTimer, maxLicences, ValidUntil"
            sqlFilter = "active=1 AND Deleted=0"
            ' Only schemes that are active and not deleted are read. Their GUIDs drive every later
            ' filter except the message editor one.
            Dim dtSchemes As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.Schemes, fieldList, "", SQL2.OrderBY.ASC, sqlFilter, 0)
            Dim schemeGUIDs As New ArrayList
            For Each schemeRow As DataRow In dtSchemes.Rows
                schemeGUIDs.Add(schemeRow("GUID"))
            Next
            ' An empty list gets one blank entry, so the IN (...) lists built from it are never
            ' empty.
            If schemeGUIDs.Count = 0 Then schemeGUIDs.Add("")
            ' This quoted, comma-separated GUID list is reused by the groups, reloads and messages
            ' filters.
            Dim sqlScheme As String = HelpersBrileVia.Common.ArrayToString(schemeGUIDs, ",", "'", "'")

            'groups
            fieldList = "GUID, SchemeGUID, pollIndex, priorPoll"
            ' Groups are kept only under the schemes found above. An active group whose scheme is
            ' inactive or deleted is therefore excluded.
            sqlFilter = String.Format("active=1 AND Deleted=0 AND SchemeGUID IN ({0})", sqlScheme)
            Dim dtGroups As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.Groups, fieldList, "", SQL2.OrderBY.ASC, sqlFilter, 0)
            Dim groupGUIDs As New ArrayList
            For Each groupRow As DataRow In dtGroups.Rows
                groupGUIDs.Add(groupRow("GUID"))
            Next
            ' Same blank-entry guard as for schemes, so the accounts IN list is never empty.
            If groupGUIDs.Count = 0 Then groupGUIDs.Add("")
            Dim sqlGroups As String = HelpersBrileVia.Common.ArrayToString(groupGUIDs, ",", "'", "'")

            'accounts
            fieldList = "GUID, SchemeGUID, GroupGUID, pollIndex"
            ' Accounts are filtered by group only. An account survives only if its group, and
            ' through it that group's scheme, passed the earlier filters.
            sqlFilter = String.Format("active=1 AND Deleted=0 AND GroupGUID IN ({0})", sqlGroups)
            Dim dtAccounts As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.Accounts, fieldList, "", SQL2.OrderBY.ASC, sqlFilter, 0)

            'pollreloads
            fieldList = "GUID, SchemeGUID, AccountGUID, PollActionID, PollDateLimit"
            ' Reloads have no active/deleted check. They need a PollActionID greater than the
            ' empty string, which drops both empty and NULL values. They must also meet the date
            ' condition that Common.FieldDateLimit builds for PollDateLimit.
            sqlFilter = String.Format("SchemeGUID IN ({0}) AND PollActionID>'' AND {1}", sqlScheme, Common.FieldDateLimit("PollDateLimit"))
            Dim dtReloads As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.PollReload, fieldList, "", SQL2.OrderBY.ASC, sqlFilter, 0)

            'pollmessages
            fieldList = "GUID, MessageEditorGUID, SchemeGUID, GroupGUID, AccountGUID, PollMessageID, MessageDateLimit, CreatedDate"
            ' Messages use the same pattern as reloads: the scheme list, a non-empty
            ' PollMessageID, and the date condition on MessageDateLimit.
            sqlFilter = String.Format("SchemeGUID IN ({0}) AND PollMessageID>'' AND {1}", sqlScheme, Common.FieldDateLimit("MessageDateLimit"))
            Dim dtMessages As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.PollMessages, fieldList, "", SQL2.OrderBY.ASC, sqlFilter, 0)

            'messageeditor
            Dim msgEditorGUIDs As New ArrayList
            ' Duplicates are not removed. A GUID shared by several messages appears several times
            ' in the IN list, which matches the same editor rows.
            For Each msgRow As DataRow In dtMessages.Rows
                msgEditorGUIDs.Add(msgRow("MessageEditorGUID"))
            Next
            If msgEditorGUIDs.Count = 0 Then msgEditorGUIDs.Add("")


            ' All editor columns are read, unlike the explicit field lists above.
            fieldList = "*"
            sqlFilter = String.Format("GUID IN ({0})", HelpersBrileVia.Common.ArrayToString(msgEditorGUIDs, ",", "'", "'"))
            Dim dtMsgEditor As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.MessageEditor, fieldList, "", SQL2.OrderBY.ASC, sqlFilter, 0)


            ' Each table is renamed through the last index right after it is added. The add order
            ' fixes the positions 0 to 5 in ds.Tables.
            ds.Tables.Add(dtSchemes)
            ds.Tables(ds.Tables.Count - 1).TableName = "PollSchemes"

            ds.Tables.Add(dtGroups)
            ds.Tables(ds.Tables.Count - 1).TableName = "PollGroups"

            ds.Tables.Add(dtAccounts)
            ds.Tables(ds.Tables.Count - 1).TableName = "PollAccounts"

            ds.Tables.Add(dtReloads)
            ds.Tables(ds.Tables.Count - 1).TableName = "PollReloads"

            ds.Tables.Add(dtMessages)
            ds.Tables(ds.Tables.Count - 1).TableName = "PollMessages"

            ds.Tables.Add(dtMsgEditor)
            ds.Tables(ds.Tables.Count - 1).TableName = "PollMessageEditor"

            Return ds
        End Function

        ''' <summary>
        ''' Joins brand schemes with their type-9 params rows. It first narrows the rows by a text
        ''' match on the salt key, then parses each params text to get the actual value. It returns
        ''' one entry per brand whose salt is non-empty.
        ''' </summary>
        Public Shared Function GetBrandsParamSalts() As List(Of AutoprovLibs.v2.Structures.BrandParamSalt)
            Dim sql As New StringBuilder
            Dim salts As New List(Of AutoprovLibs.v2.Structures.BrandParamSalt)
            sql.AppendFormat("SELECT SCH.GUID, PAR.params FROM {0} AS SCH, {1} AS PAR", dbTables.Schemes, dbTables.Params)
            sql.Append(" WHERE SCH.GUID=PAR.SchemeGUID")
            sql.Append(" AND SCH.IsBrand=1")
            sql.AppendFormat(" AND PAR.paramsType={0}", 9)
            ' Each backslash becomes four. In a MySQL string literal used with LIKE, a backslash
            ' is unescaped once by the string parser and once by the pattern. So \\\\ in the SQL
            ' matches a single literal backslash in the stored params.
            sql.AppendFormat(" AND PAR.params LIKE '%{0}%'", Replace("\WebApp\ParamSalt", "\", "\\\\"))
            Dim dt As DataTable = SQL2.GetDataTable(sql)
            For Each row As DataRow In dt.Rows
                ' The raw params text is cleaned before the key lookup. The LIKE above is only a
                ' coarse pre-filter, and this parse decides the value.
                Dim cleanParams As String = Params.GetCleanParams(row("params"), False)
                Dim salt As String = Params.GetParamValue(cleanParams, "\WebApp\ParamSalt", Params.paramsListDelimiter.ParamsSeparator)
                ' In VB, string comparison treats Nothing like "", so both a missing and an empty
                ' salt are skipped.
                If salt > "" Then salts.Add(New AutoprovLibs.v2.Structures.BrandParamSalt(row("GUID"), salt))
            Next
            Return salts
        End Function

        ''' <summary>
        ''' Loads every non-deleted scheme and params row and leaves building the profiles to
        ''' Profiles.GetAllProfiles.
        ''' </summary>
        Public Shared Function GetAllProfiles() As List(Of AutoprovLibs.v2.Structures.AutoprovProfile)
            Dim dtSchemes As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.Schemes, "Deleted=0", "")
            Dim dtParams As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.Params, "Deleted=0", "")
            Return Profiles.GetAllProfiles(dtSchemes, dtParams)
        End Function

    End Class

    Public Class Sync

        ''' <summary>
        ''' Incremental pull: only rows with RoboTimeStamp strictly after timeStamp are returned. A
        ''' row stamped exactly at timeStamp is not returned again. The stamp is formatted by
        ''' MySqlDate and compared as a quoted literal.
        ''' </summary>
        Public Shared Function GetLicenseCodes(timeStamp As Date) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes)
            Dim sqlFilter As String = String.Format("RoboTimeStamp>'{0}'", HelpersBrileVia.Common.MySqlDate(timeStamp, True))
            Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.LicenseCodes, sqlFilter, "")
            Return HelpersBrileVia.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes)(dt)
        End Function

        ''' <summary>
        ''' Same incremental filter as GetLicenseCodes, applied to the params table.
        ''' </summary>
        Public Shared Function GetLicenseCodesParams(timeStamp As Date) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params)
            Dim sqlFilter As String = String.Format("RoboTimeStamp>'{0}'", HelpersBrileVia.Common.MySqlDate(timeStamp, True))
            Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.LicenseCodesParams, sqlFilter, "")
            Return HelpersBrileVia.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params)(dt)
        End Function

        ''' <summary>
        ''' Same incremental filter, applied to phone ID rows.
        ''' </summary>
        Public Shared Function GetLicenseCodesPhoneIDs(timeStamp As Date) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids)
            Dim sqlFilter As String = String.Format("RoboTimeStamp>'{0}'", HelpersBrileVia.Common.MySqlDate(timeStamp, True))
            Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.LicenseCodesPhoneIDs, sqlFilter, "")
            Return HelpersBrileVia.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids)(dt)
        End Function

        ''' <summary>
        ''' Same incremental filter, applied to license code log rows.
        ''' </summary>
        Public Shared Function GetLicenseCodesLogs(timeStamp As Date) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_logs)
            Dim sqlFilter As String = String.Format("RoboTimeStamp>'{0}'", HelpersBrileVia.Common.MySqlDate(timeStamp, True))
            Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.LicenseCodesLogs, sqlFilter, "")
            Return HelpersBrileVia.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_logs)(dt)
        End Function

        ''' <summary>
        ''' Same incremental filter, applied to the phone ID delete records that DeletePhoneIDs
        ''' later consumes.
        ''' </summary>
        Public Shared Function GetLicenseCodesPhoneIDsDeletes(timeStamp As Date) As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids_deletes)
            Dim sqlFilter As String = String.Format("RoboTimeStamp>'{0}'", HelpersBrileVia.Common.MySqlDate(timeStamp, True))
            Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(dbTables.LicenseCodesPhoneIDsDeletes, sqlFilter, "")
            Return HelpersBrileVia.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids_deletes)(dt)
        End Function

        ''' <summary>
        ''' Upserts each license code through SaveRow, keyed on its GUID. The counters are ByRef and
        ''' only added to, so a caller can total them across several Save calls. A success always
        ''' counts as an update and cntInserts is left unchanged. The function returns True
        ''' regardless of failures, which show up only in cntErrors.
        ''' </summary>
        Public Shared Function SaveLicenseCodes(licensingUseInternRequest As Boolean, licenseCodes As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean

            For Each licenseCode In licenseCodes
                Dim fieldValues As New List(Of SQL2.FieldValue)

                ' The customer, shop invoice and article GUIDs are written only when
                ' licensingUseInternRequest is True. Otherwise those columns are not in the field
                ' list.
                If licensingUseInternRequest Then
                    fieldValues.Add(New SQL2.FieldValue("CustomerGUID", licenseCode.CustomerGUID))
                    fieldValues.Add(New SQL2.FieldValue("ShopCustomerGUID", licenseCode.ShopCustomerGUID))
                    fieldValues.Add(New SQL2.FieldValue("ShopInvoiceGUID", licenseCode.ShopInvoiceGUID))
                    fieldValues.Add(New SQL2.FieldValue("ShopArticleGUID", licenseCode.ShopArticleGUID))
                End If
                fieldValues.Add(New SQL2.FieldValue("CustomerNumber", licenseCode.CustomerNumber))
                fieldValues.Add(New SQL2.FieldValue("InvoiceNumber", licenseCode.InvoiceNumber))

                fieldValues.Add(New SQL2.FieldValue("SchemeGUID", licenseCode.SchemeGUID))
                fieldValues.Add(New SQL2.FieldValue("BrandID", licenseCode.BrandID))

                fieldValues.Add(New SQL2.FieldValue("RequestedOn", licenseCode.RequestedOn))
                fieldValues.Add(New SQL2.FieldValue("LicenseKey", licenseCode.LicenseKey))
                fieldValues.Add(New SQL2.FieldValue("LicenseCounter", licenseCode.LicenseCounter))
                fieldValues.Add(New SQL2.FieldValue("Factor", licenseCode.Factor))
                ' Booleans are stored as 1/0. The Licensing queries test IsActive=1 and
                ' IsTestKey=1 against these values.
                fieldValues.Add(New SQL2.FieldValue("IsActive", IIf(licenseCode.IsActive, 1, 0)))
                fieldValues.Add(New SQL2.FieldValue("IsTestKey", IIf(licenseCode.IsTestKey, 1, 0)))
                fieldValues.Add(New SQL2.FieldValue("LicenseDate", licenseCode.LicenseDate))
                fieldValues.Add(New SQL2.FieldValue("ValidUntil", licenseCode.ValidUntil))

                fieldValues.Add(New SQL2.FieldValue("Firstname", licenseCode.Firstname))
                fieldValues.Add(New SQL2.FieldValue("Lastname", licenseCode.Lastname))
                fieldValues.Add(New SQL2.FieldValue("Company", licenseCode.Company))
                fieldValues.Add(New SQL2.FieldValue("CustomerNumber2", licenseCode.CustomerNumber2))

                fieldValues.Add(New SQL2.FieldValue("CreatedDate", licenseCode.CreatedDate))
                fieldValues.Add(New SQL2.FieldValue("ChangedDate", licenseCode.ChangedDate))
                ' RoboTimeStamp is copied from the source row rather than set here, so the synced
                ' row keeps the stamp that the incremental Get functions compare against.
                fieldValues.Add(New SQL2.FieldValue("RoboTimeStamp", licenseCode.RoboTimeStamp))
                'save
                If SQL2.SaveRow(dbTables.LicenseCodes, fieldValues, "GUID", licenseCode.GUID, False) Then cntUpdates += 1 Else cntErrors += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' Upserts params rows by GUID with the same counting rules as SaveLicenseCodes.
        ''' </summary>
        Public Shared Function SaveLicenseCodesParams(licenseCodeParams As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_params), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean

            For Each licenseCodeParam In licenseCodeParams
                Dim fieldValues As New List(Of SQL2.FieldValue)
                fieldValues.Add(New SQL2.FieldValue("LicenseCodeGUID", licenseCodeParam.LicenseCodeGUID))
                fieldValues.Add(New SQL2.FieldValue("Params", licenseCodeParam.Params))
                fieldValues.Add(New SQL2.FieldValue("CreatedDate", licenseCodeParam.CreatedDate))
                fieldValues.Add(New SQL2.FieldValue("RoboTimeStamp", licenseCodeParam.RoboTimeStamp))
                'save
                If SQL2.SaveRow(dbTables.LicenseCodesParams, fieldValues, "GUID", licenseCodeParam.GUID, False) Then cntUpdates += 1 Else cntErrors += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' Upserts phone ID rows by GUID. The MD5 value is taken as received, not recomputed from
        ''' PhoneId.
        ''' </summary>
        Public Shared Function SaveLicenseCodesPhoneIDs(phoneIDs As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean

            For Each phoneID In phoneIDs
                Dim fieldValues As New List(Of SQL2.FieldValue)
                fieldValues.Add(New SQL2.FieldValue("LicenseKey", phoneID.LicenseKey))
                fieldValues.Add(New SQL2.FieldValue("PhoneId", phoneID.PhoneId))
                fieldValues.Add(New SQL2.FieldValue("MD5", phoneID.MD5))
                fieldValues.Add(New SQL2.FieldValue("PhoneStatus", phoneID.PhoneStatus))
                fieldValues.Add(New SQL2.FieldValue("SoftwareVersion", phoneID.SoftwareVersion))
                fieldValues.Add(New SQL2.FieldValue("LocalIP", phoneID.LocalIP))
                fieldValues.Add(New SQL2.FieldValue("WinUser", phoneID.WinUser))
                fieldValues.Add(New SQL2.FieldValue("LastVersionUpdate", phoneID.LastVersionUpdate))
                fieldValues.Add(New SQL2.FieldValue("CreatedDate", phoneID.CreatedDate))
                fieldValues.Add(New SQL2.FieldValue("RoboTimeStamp", phoneID.RoboTimeStamp))
                'save
                If SQL2.SaveRow(dbTables.LicenseCodesPhoneIDs, fieldValues, "GUID", phoneID.GUID, False) Then cntUpdates += 1 Else cntErrors += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' Upserts log rows by GUID with the same counting rules as the other Save functions.
        ''' </summary>
        Public Shared Function SaveLicenseCodesLogs(logs As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_logs), ByRef cntErrors As Integer, ByRef cntInserts As Integer, ByRef cntUpdates As Integer) As Boolean

            For Each log In logs
                Dim fieldValues As New List(Of SQL2.FieldValue)
                fieldValues.Add(New SQL2.FieldValue("LicenseKey", log.LicenseKey))
                fieldValues.Add(New SQL2.FieldValue("PhoneId", log.PhoneId))
                fieldValues.Add(New SQL2.FieldValue("PhoneStatus", log.PhoneStatus))
                fieldValues.Add(New SQL2.FieldValue("SoftwareVersion", log.SoftwareVersion))
                fieldValues.Add(New SQL2.FieldValue("Reason", log.Reason))
                fieldValues.Add(New SQL2.FieldValue("ReasonString", log.ReasonString))
                fieldValues.Add(New SQL2.FieldValue("CreatedDate", log.CreatedDate))
                fieldValues.Add(New SQL2.FieldValue("RoboTimeStamp", log.RoboTimeStamp))
                'save
                If SQL2.SaveRow(dbTables.LicenseCodesLogs, fieldValues, "GUID", log.GUID, False) Then cntUpdates += 1 Else cntErrors += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' Deletes the log rows for each entry's license key and phone ID immediately, then deletes
        ''' all listed phone ID rows in one batched statement. cntDeletes is overwritten, not added
        ''' to, with the number of entries. For example, three entries give 3 even if some rows were
        ''' already gone or GUIDs repeat. DELETE results are not checked, and the function returns
        ''' True.
        ''' </summary>
        Public Shared Function DeletePhoneIDs(phoneIDsDeletes As List(Of AutoprovLibs.v2.Structures.DB.ninja_keys_license_codes_phoneids_deletes), ByRef cntErrors As Integer, ByRef cntDeletes As Integer) As Boolean
            Dim guids As New System.Collections.ArrayList

            For Each phoneIdDelete In phoneIDsDeletes
                Dim guid As String = phoneIdDelete.PhoneIdGUID
                ' The GUID is escaped before being added, because ArrayToString only wraps each
                ' value in quotes.
                guids.Add(EscapeSqlValue(guid))

                'logs
                Dim sqlDelete As New StringBuilder
                sqlDelete.AppendFormat("LicenseKey='{0}' AND PhoneID='{1}'", EscapeSqlValue(phoneIdDelete.LicenseKey), EscapeSqlValue(phoneIdDelete.PhoneId))
                SQL2.DELETE_FROM_TABLE(dbTables.LicenseCodesLogs, sqlDelete)
            Next

            ' The batched delete is skipped for an empty input, so no empty IN () is ever built.
            If guids.Count > 0 Then
                'phoneids
                Dim sqlDelete As New StringBuilder
                sqlDelete.AppendFormat("GUID IN ({0})", HelpersBrileVia.Common.ArrayToString(guids, ",", "'", "'"))
                SQL2.DELETE_FROM_TABLE(dbTables.LicenseCodesPhoneIDs, sqlDelete)
            End If
            cntDeletes = guids.Count

            Return True
        End Function
    End Class
    Public Class Licensing
        ''' <summary>
        ''' Both table names are resolved once, when the class is first used, and shared by every
        ''' query below.
        ''' </summary>
        Private Shared dbTableCodes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes)
        Private Shared dbTablePhoneIds As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids)


        ''' <summary>
        ''' Sets PhoneId and its MD5 together so they stay consistent. The hash is taken from the
        ''' unescaped value and formatted as hex, so it needs no escaping.
        ''' </summary>
        Public Shared Function UpdatePhoneID(phoneIdGUID As String, newPhoneID As String) As Boolean
            Dim sql As New StringBuilder
            sql.AppendFormat("UPDATE {0}", dbTablePhoneIds)
            sql.AppendFormat(" SET PhoneId='{0}', MD5='{1}'", EscapeSqlValue(newPhoneID), Global.HelpersBrileVia.Crypt.MD5.MD5Hash(newPhoneID, Global.HelpersBrileVia.Crypt.MD5.MD5Format.Hex))
            sql.AppendFormat(" WHERE GUID='{0}'", EscapeSqlValue(phoneIdGUID))

            Return SQL2.ExecuteCommand(sql)
        End Function

        ''' <summary>
        ''' Updates by license key and old phone ID rather than GUID. Every row matching that pair
        ''' is changed.
        ''' </summary>
        Public Shared Function UpdatePhoneID(licenseKey As String, oldPhoneID As String, newPhoneID As String) As Boolean
            Dim sql As New StringBuilder
            sql.AppendFormat("UPDATE {0}", dbTablePhoneIds)
            sql.AppendFormat(" SET PhoneId='{0}', MD5='{1}'", EscapeSqlValue(newPhoneID), Global.HelpersBrileVia.Crypt.MD5.MD5Hash(newPhoneID, Global.HelpersBrileVia.Crypt.MD5.MD5Format.Hex))
            sql.AppendFormat(" WHERE LicenseKey='{0}'", EscapeSqlValue(licenseKey))
            sql.AppendFormat(" AND PhoneId='{0}'", EscapeSqlValue(oldPhoneID))

            Return SQL2.ExecuteCommand(sql)
        End Function

        ''' <summary>
        ''' Looks for an active test key in the scheme whose phone ID row equals LICID or
        ''' LICID_Left. It returns "" when nothing matches. With no ORDER BY, the row picked among
        ''' several matches is not determined by the query.
        ''' </summary>
        Public Shared Function GetTestLicenseKey(schemeGUID As String, LICID As String, LICID_Left As String) As String
            Dim key As String = ""
            Dim sql As New StringBuilder
            sql.AppendFormat("SELECT LC.LicenseKey, LCP.GUID AS PhoneIdGUID, LCP.PhoneId FROM {0} AS LC, {1} AS LCP", dbTableCodes, dbTablePhoneIds)
            sql.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            sql.AppendFormat(" AND LC.SchemeGUID='{0}'", EscapeSqlValue(schemeGUID))
            sql.AppendFormat(" AND (LCP.PhoneId='{0}' OR LCP.PhoneId='{1}')", EscapeSqlValue(LICID), EscapeSqlValue(LICID_Left))
            sql.Append(" AND LC.IsActive=1")
            sql.Append(" AND LC.IsTestKey=1")
            Dim dr As DataRow = SQL2.GetDataRow(sql.ToString)
            If Not dr Is Nothing Then
                key = dr("LicenseKey")
                Dim guid As String = dr("PhoneIdGUID")
                Dim phoneID As String = dr("PhoneId")
                ' A stored phone ID of at most 36 characters is overwritten with LICID; a longer
                ' one is kept. For example, a 36-character value matched through LICID_Left
                ' becomes LICID. A stored value already equal to a short LICID is rewritten
                ' unchanged.
                If phoneID.Length <= 36 Then UpdatePhoneID(guid, LICID)
            End If
            Return key
        End Function

        ''' <summary>
        ''' Same lookup and phone ID rewrite as GetTestLicenseKey, but without the IsActive and
        ''' IsTestKey conditions, so any key of the scheme can match.
        ''' </summary>
        Public Shared Function GetExistingLicenseKey(schemeGUID As String, LICID As String, LICID_Left As String) As String
            Dim key As String = ""
            Dim sql As New StringBuilder
            sql.AppendFormat("SELECT LC.LicenseKey, LCP.GUID AS PhoneIdGUID, LCP.PhoneId FROM {0} AS LC, {1} AS LCP", dbTableCodes, dbTablePhoneIds)
            sql.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            sql.AppendFormat(" AND LC.SchemeGUID='{0}'", EscapeSqlValue(schemeGUID))
            sql.AppendFormat(" AND (LCP.PhoneId='{0}' OR LCP.PhoneId='{1}')", EscapeSqlValue(LICID), EscapeSqlValue(LICID_Left))
            Dim dr As DataRow = SQL2.GetDataRow(sql.ToString)
            If Not dr Is Nothing Then
                key = dr("LicenseKey")
                Dim guid As String = dr("PhoneIdGUID")
                Dim phoneID As String = dr("PhoneId")
                If phoneID.Length <= 36 Then UpdatePhoneID(guid, LICID)
            End If
            Return key
        End Function

        ''' <summary>
        ''' Uses the same join and match as the key lookups but only counts rows. It does not
        ''' rewrite the phone ID, unlike the two lookups.
        ''' </summary>
        Public Shared Function HasBrandLicense(schemeGUID As String, LICID As String, LICID_Left As String) As Boolean
            Dim sql As New StringBuilder
            sql.AppendFormat("SELECT COUNT(*) FROM {0} AS LC, {1} AS LCP", dbTableCodes, dbTablePhoneIds)
            sql.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            sql.AppendFormat(" AND LC.SchemeGUID='{0}'", EscapeSqlValue(schemeGUID))
            sql.AppendFormat(" AND (LCP.PhoneId='{0}' OR LCP.PhoneId='{1}')", EscapeSqlValue(LICID), EscapeSqlValue(LICID_Left))
            Return SQL2.GetScalar(sql) > 0
        End Function
    End Class

    ''' <summary>
    ''' Doubles backslashes and single quotes so a value can sit inside a single-quoted MySQL
    ''' literal. For example, O'B\x becomes O''B\\x. Nothing is returned as Nothing, which
    ''' String.Format renders as an empty string inside the quotes.
    ''' </summary>
    Private Shared Function EscapeSqlValue(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

End Class
