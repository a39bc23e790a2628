Partial Public Class SQL2

    ''' <summary>
    ''' Hands the table's list of TableFields to the check of the configured database type.
    ''' </summary>
    Public Shared Sub CheckDBTable(tableName As String, fields As IList)
        Select Case GetDbType()
            Case dbTypes.MySQL
                MySQL.CheckDB.CheckDBTable(tableName, fields)
            Case dbTypes.OleDB
                OleDB.CheckDB.CheckDBTable(tableName, fields)
            Case dbTypes.SQLite
                SQLite.CheckDB.CheckDBTable(tableName, fields)
        End Select
    End Sub

    ''' <summary>
    ''' What the TableFields of the three types share: a column's name, its default ("" for
    ''' none), whether it is the key and whether it takes no NULL.
    ''' </summary>
    Public MustInherit Class TableFieldBase
        Public ReadOnly Property Name As String
        Public ReadOnly Property DefaultValue As String
        Public ReadOnly Property IsKey As Boolean
        Public ReadOnly Property NotNull As Boolean

        Protected Sub New(name As String, defaultValue As String, isKey As Boolean, notNull As Boolean)
            Me.Name = name
            Me.DefaultValue = defaultValue
            Me.IsKey = isKey
            Me.NotNull = notNull
        End Sub

        ''' <summary>
        ''' The engine's type of the column.
        ''' </summary>
        Protected MustOverride ReadOnly Property ColumnType As String

        ''' <summary>
        ''' The column as CREATE TABLE and ADD COLUMN take it. A default that is not a number goes
        ''' in quotes.
        ''' </summary>
        Protected Friend Overridable Function Definition() As String
            Dim sql As String = Name & " " & ColumnType
            If NotNull Then sql &= " NOT NULL"
            If DefaultValue > "" Then sql &= " DEFAULT " & If(IsNumeric(DefaultValue), DefaultValue, "'" & DefaultValue.Replace("'", "''") & "'")
            Return sql
        End Function

        ''' <summary>
        ''' The column as PRIMARY KEY takes it.
        ''' </summary>
        Protected Friend Overridable Function KeyColumn() As String
            Return Name
        End Function

        ''' <summary>
        ''' Where ADD COLUMN puts the column among the table's columns; "" for the end.
        ''' </summary>
        Protected Friend Overridable Function Position(tableColumns As ICollection(Of String)) As String
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Creates the table with its columns and key where it has no columns yet; otherwise adds
    ''' each listed column that tableColumns lacks.
    ''' </summary>
    Private Shared Sub CheckTable(tableName As String, fields As IList, tableColumns As List(Of String))
        Dim list As List(Of TableFieldBase) = fields.Cast(Of TableFieldBase)().ToList()
        If tableColumns.Count = 0 Then
            Dim columns As List(Of String) = list.Select(Function(f) f.Definition()).ToList()
            Dim keys As String() = list.Where(Function(f) f.IsKey).Select(Function(f) f.KeyColumn()).ToArray()
            If keys.Length > 0 Then columns.Add(String.Format("CONSTRAINT PK_{0} PRIMARY KEY ({1})", tableName, String.Join(", ", keys)))
            ExecuteCommand(String.Format("CREATE TABLE {0} ({1})", tableName, String.Join(", ", columns)))
            Return
        End If
        For Each field As TableFieldBase In list
            If tableColumns.Contains(field.Name, StringComparer.OrdinalIgnoreCase) Then Continue For
            ExecuteCommand(String.Format("ALTER TABLE {0} ADD COLUMN {1}{2}", tableName, field.Definition(), field.Position(tableColumns)))
            tableColumns.Add(field.Name)
        Next
    End Sub

    ''' <summary>
    ''' The table's column names from the provider's schema collection, which the OleDb provider
    ''' and SQLite's both give.
    ''' </summary>
    Private Shared Function SchemaColumns(tableName As String) As List(Of String)
        Return Run("", {}, Function(factory, command) command.Connection.GetSchema("Columns", {Nothing, Nothing, tableName, Nothing}).
            Rows.Cast(Of DataRow)().Select(Function(row) CStr(row("COLUMN_NAME"))).ToList())
    End Function

    Public Class MySQL

        Public Class CheckDB

            ''' <summary>
            ''' The lists name the same types differently from file to file. A name that is a
            ''' MySQL type or synonym is that type: LONG and LONG VARCHAR are MEDIUMTEXT, INT2 is
            ''' SMALLINT and INT3 is MEDIUMINT. GUID and string names are VARCHAR(255).
            ''' </summary>
            Public Enum FieldType
                varchar
                [String]
                tString
                tURIReference
                GUID
                tNVARCHAR
                [char]
                bool
                [boolean]
                tBoolean
                tinyint
                tTINYINT
                tSHORT
                int2
                int3
                tMEDIUMINT
                int
                int0
                tInteger
                bigint
                tBigInt
                LongInt
                TYPE_BIGINT_UNSIGNED
                float
                TYPE_DOUBLE
                [Decimal]
                text
                tText
                TYPE_TEXT
                [Long]
                tLong
                TYPE_LONG_VARCHAR
                TYPE_MEDIUMTEXT
                longtext
                tBlob
                TYPE_MEDIUMBLOB
                longblob
                [Date]
                tDate
                TYPE_YEAR
                datetime
                TYPE_DATETIME
                timestamp
                tTimeStamp
                TYPE_TIMESTAMP
            End Enum

            ''' <summary>
            ''' after names the column that this one follows when it is added to a table that has
            ''' that column. autoTimeStamp makes a TIMESTAMP or DATETIME column take the time of
            ''' each insert and update.
            ''' </summary>
            Public Class TableField
                Inherits TableFieldBase

                Public ReadOnly Property Type As FieldType
                Public ReadOnly Property After As String
                Public ReadOnly Property AutoTimeStamp As Boolean

                Public Sub New(name As String, type As FieldType, Optional after As String = "", Optional autoTimeStamp As Boolean = False,
                               Optional defaultValue As String = "", Optional isKey As Boolean = False, Optional notNull As Boolean = False)
                    MyBase.New(name, defaultValue, isKey, notNull)
                    Me.Type = type
                    Me.After = after
                    Me.AutoTimeStamp = autoTimeStamp
                End Sub

                Protected Overrides ReadOnly Property ColumnType As String
                    Get
                        Select Case Type
                            Case FieldType.varchar, FieldType.String, FieldType.tString, FieldType.tURIReference, FieldType.GUID
                                Return "VARCHAR(255)"
                            Case FieldType.tNVARCHAR
                                Return "NVARCHAR(255)"
                            Case FieldType.char
                                Return "CHAR(36)"
                            Case FieldType.bool, FieldType.boolean, FieldType.tBoolean
                                Return "BOOL"
                            Case FieldType.tinyint, FieldType.tTINYINT
                                Return "TINYINT"
                            Case FieldType.tSHORT, FieldType.int2
                                Return "SMALLINT"
                            Case FieldType.int3, FieldType.tMEDIUMINT
                                Return "MEDIUMINT"
                            Case FieldType.int, FieldType.int0, FieldType.tInteger
                                Return "INT"
                            Case FieldType.bigint, FieldType.tBigInt, FieldType.LongInt
                                Return "BIGINT"
                            Case FieldType.TYPE_BIGINT_UNSIGNED
                                Return "BIGINT UNSIGNED"
                            Case FieldType.float
                                Return "FLOAT"
                            Case FieldType.TYPE_DOUBLE
                                Return "DOUBLE"
                            Case FieldType.Decimal
                                Return "DECIMAL(10,2)"
                            Case FieldType.text, FieldType.tText, FieldType.TYPE_TEXT
                                Return "TEXT"
                            Case FieldType.Long, FieldType.tLong, FieldType.TYPE_LONG_VARCHAR, FieldType.TYPE_MEDIUMTEXT
                                Return "MEDIUMTEXT"
                            Case FieldType.longtext
                                Return "LONGTEXT"
                            Case FieldType.tBlob
                                Return "BLOB"
                            Case FieldType.TYPE_MEDIUMBLOB
                                Return "MEDIUMBLOB"
                            Case FieldType.longblob
                                Return "LONGBLOB"
                            Case FieldType.Date, FieldType.tDate
                                Return "DATE"
                            Case FieldType.TYPE_YEAR
                                Return "YEAR"
                            Case FieldType.datetime, FieldType.TYPE_DATETIME
                                Return "DATETIME"
                            Case Else
                                Return "TIMESTAMP"
                        End Select
                    End Get
                End Property

                ''' <summary>
                ''' A BOOL without a default of its own is off until set, as Access's Yes/No is.
                ''' </summary>
                Protected Friend Overrides Function Definition() As String
                    Dim sql As String = MyBase.Definition()
                    If ColumnType = "BOOL" AndAlso DefaultValue = "" Then sql &= " DEFAULT 0"
                    If AutoTimeStamp AndAlso (ColumnType = "TIMESTAMP" OrElse ColumnType = "DATETIME") Then sql &= " DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP"
                    Return sql
                End Function

                ''' <summary>
                ''' MySQL keys a TEXT or BLOB column by its first 255 characters.
                ''' </summary>
                Protected Friend Overrides Function KeyColumn() As String
                    Return If(ColumnType.Contains("TEXT") OrElse ColumnType.Contains("BLOB"), Name & "(255)", Name)
                End Function

                Protected Friend Overrides Function Position(tableColumns As ICollection(Of String)) As String
                    Return If(After > "" AndAlso tableColumns.Contains(After, StringComparer.OrdinalIgnoreCase), " AFTER " & After, "")
                End Function
            End Class

            ''' <summary>
            ''' Reads the table's columns from the database's catalogue, then creates or completes it.
            ''' </summary>
            Public Shared Sub CheckDBTable(tableName As String, fields As IList)
                Dim dt As DataTable = Table("SELECT COLUMN_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME=@p0", tableName)
                CheckTable(tableName, fields, dt.Rows.Cast(Of DataRow)().Select(Function(row) CStr(row(0))).ToList())
            End Sub

        End Class

    End Class

    ''' <summary>
    ''' Access through its OleDb provider. The DDL keeps to Access's type names that SQLite takes
    ''' too, since SQLite stands in for Access where Access is not installed.
    ''' </summary>
    Public Class OleDB

        Public Class CheckDB

            ''' <summary>
            ''' Text, memo (LONGTEXT), Yes/No (BIT), whole-number, floating-point, date and OLE object
            ''' (LONGBINARY) types under the names that the lists use.
            ''' </summary>
            Public Enum FieldType
                TYPE_TEXT
                TYPE_VARCHAR
                feSTRING
                fText255
                feSTRING40
                feSTRING50
                TYPE_MEMO
                TYPE_LONG_VARCHAR
                feMEMOTEXT
                fText255toMemo
                fMemo
                TYPE_BOOL
                feBOOL
                fByte
                feINT
                fInt
                TYPE_LONG
                feLONG
                fLngInt
                feBIGINT
                feDOUBLE
                TYPE_DATETIME
                feDATETIME
                fDate
                TYPE_OLEOBJECT
                feMEMOBIN
            End Enum

            Public Class TableField
                Inherits TableFieldBase

                Public ReadOnly Property Type As FieldType

                Public Sub New(name As String, type As FieldType, Optional defaultValue As String = "", Optional isKey As Boolean = False)
                    MyBase.New(name, defaultValue, isKey, False)
                    Me.Type = type
                End Sub

                Protected Overrides ReadOnly Property ColumnType As String
                    Get
                        Select Case Type
                            Case FieldType.TYPE_TEXT, FieldType.feSTRING, FieldType.fText255
                                Return "TEXT(255)"
                            Case FieldType.TYPE_VARCHAR
                                Return "VARCHAR(255)"
                            Case FieldType.feSTRING40
                                Return "TEXT(40)"
                            Case FieldType.feSTRING50
                                Return "TEXT(50)"
                            Case FieldType.TYPE_MEMO, FieldType.TYPE_LONG_VARCHAR, FieldType.feMEMOTEXT, FieldType.fText255toMemo, FieldType.fMemo
                                Return "LONGTEXT"
                            Case FieldType.TYPE_BOOL, FieldType.feBOOL
                                Return "BIT"
                            Case FieldType.fByte
                                Return "BYTE"
                            Case FieldType.feINT, FieldType.fInt
                                Return "INTEGER"
                            Case FieldType.TYPE_LONG, FieldType.feLONG, FieldType.fLngInt
                                Return "LONG"
                            Case FieldType.feBIGINT
                                Return "BIGINT"
                            Case FieldType.feDOUBLE
                                Return "DOUBLE"
                            Case FieldType.TYPE_DATETIME, FieldType.feDATETIME, FieldType.fDate
                                Return "DATETIME"
                            Case Else
                                Return "LONGBINARY"
                        End Select
                    End Get
                End Property
            End Class

            Public Shared Sub CheckDBTable(tableName As String, fields As IList)
                CheckTable(tableName, fields, SchemaColumns(tableName))
            End Sub

        End Class

    End Class

    Public Class SQLite

        Public Class CheckDB

            Public Enum FieldType
                VARCHAR
                fText255
                fMemo
                INT
                fBool
                DATE_TIME
                fDate
            End Enum

            Public Class TableField
                Inherits TableFieldBase

                Public ReadOnly Property Type As FieldType

                Public Sub New(name As String, type As FieldType, defaultValue As String, isKey As Boolean, notNull As Boolean)
                    MyBase.New(name, defaultValue, isKey, notNull)
                    Me.Type = type
                End Sub

                Protected Overrides ReadOnly Property ColumnType As String
                    Get
                        Select Case Type
                            Case FieldType.VARCHAR, FieldType.fText255
                                Return "VARCHAR(255)"
                            Case FieldType.fMemo
                                Return "TEXT"
                            Case FieldType.INT
                                Return "INTEGER"
                            Case FieldType.fBool
                                Return "BOOLEAN"
                            Case Else
                                Return "DATETIME"
                        End Select
                    End Get
                End Property
            End Class

            Public Shared Sub CheckDBTable(tableName As String, fields As IList)
                CheckTable(tableName, fields, SchemaColumns(tableName))
            End Sub

        End Class

    End Class

End Class
