''' <summary>
''' Formatting helpers for the SQL that the callers build themselves.
''' </summary>
Public Class Common

    ''' <summary>
    ''' A date as Access reads it between # marks, such as 2026-12-16 14:05:00.
    ''' </summary>
    Public Shared Function OleDbDate(value As Date, withTime As Boolean) As String
        Return value.ToString(If(withTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A date as MySQL reads it between quotes, such as 2026-12-16 14:05:00.
    ''' </summary>
    Public Shared Function MySqlDate(value As Date, withTime As Boolean) As String
        Return value.ToString(If(withTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A quoted date literal, such as '2026-12-16 14:05:00', that compares with the text in which
    ''' SQLite keeps dates.
    ''' </summary>
    Public Shared Function SQLiteDate(value As Date) As String
        Return value.ToString("\'yyyy-MM-dd HH:mm:ss\'", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A new GUID as 32 hex digits, cut to length when length is between 1 and 31.
    ''' </summary>
    Public Shared Function NewGUID(length As Integer) As String
        Dim id As String = Guid.NewGuid().ToString("N")
        If length > 0 AndAlso length < id.Length Then id = id.Substring(0, length)
        Return id
    End Function

    ''' <summary>
    ''' Joins the items, each between prefix and suffix. For example {a, b} with ",", "'", "'"
    ''' gives 'a','b'.
    ''' </summary>
    Public Shared Function ArrayToString(items As IEnumerable, delimiter As String, prefix As String, suffix As String) As String
        Dim parts As New List(Of String)
        For Each item As Object In items
            parts.Add(prefix & item & suffix)
        Next
        Return String.Join(delimiter, parts)
    End Function

End Class
