''' <summary>
''' The text of a params row: one entry a line, each "name=value", such as
''' \WebApp\ParamSalt=abc. A line that starts with ";" is a comment.
''' </summary>
Public Class Params

    ''' <summary>
    ''' The character between the entries of a cleaned params text.
    ''' </summary>
    Public Enum paramsListDelimiter
        ParamsSeparator = 10
    End Enum

    ''' <summary>
    ''' The entries trimmed, one a line with a line feed between them, without empty lines and,
    ''' unless keepComments, without comments.
    ''' </summary>
    Public Shared Function GetCleanParams(params As String, keepComments As Boolean) As String
        Dim lines As IEnumerable(Of String) = params.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(line) line.Trim())
        Return String.Join(ChrW(paramsListDelimiter.ParamsSeparator), lines.Where(Function(line) line > "" AndAlso (keepComments OrElse Not line.StartsWith(";"))))
    End Function

    ''' <summary>
    ''' The value of the first entry of that name, in any case; "" when there is none.
    ''' </summary>
    Public Shared Function GetParamValue(cleanParams As String, name As String, delimiter As paramsListDelimiter) As String
        For Each entry As String In cleanParams.Split(ChrW(delimiter))
            Dim equals As Integer = entry.IndexOf("="c)
            If equals > 0 AndAlso String.Equals(entry.Substring(0, equals).Trim(), name, StringComparison.OrdinalIgnoreCase) Then Return entry.Substring(equals + 1).Trim()
        Next
        Return ""
    End Function

End Class
