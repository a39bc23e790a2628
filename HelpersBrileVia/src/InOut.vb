''' <summary>
''' File input and output.
''' </summary>
Public Class InOut

    ''' <summary>
    ''' The bytes of fileName in the folder path ("" for a full or relative file name), or Nothing
    ''' when there is no such file.
    ''' </summary>
    Public Shared Function FileToByteArray(path As String, fileName As String) As Byte()
        Dim fullName As String = IO.Path.Combine(path, fileName)
        If Not IO.File.Exists(fullName) Then Return Nothing
        Return IO.File.ReadAllBytes(fullName)
    End Function

End Class
