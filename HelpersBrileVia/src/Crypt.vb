''' <summary>
''' Hashing.
''' </summary>
Public Class Crypt

    Public Class MD5

        Public Enum MD5Format
            Hex
        End Enum

        ''' <summary>
        ''' The MD5 of the text's UTF-8 bytes; Hex gives 32 lowercase hex digits.
        ''' </summary>
        Public Shared Function MD5Hash(text As String, format As MD5Format) As String
            Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                Dim hash As Byte() = md5.ComputeHash(Global.System.Text.Encoding.UTF8.GetBytes(text))
                Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

    End Class

End Class
