' Stand-in for the outside AutoprovLibs library, which can't be had here: the structures that
' HelpersAutoprov fills and reads, with only the members that it uses. The members of the
' DB rows carry the names and types of their tables' columns.
Namespace v2.Structures

    Public Class BrandParamSalt
        Public Property SchemeGUID As String
        Public Property Salt As String

        Public Sub New(schemeGUID As String, salt As String)
            Me.SchemeGUID = schemeGUID
            Me.Salt = salt
        End Sub
    End Class

    ''' <summary>
    ''' One scheme with the cleaned text of each of its params rows.
    ''' </summary>
    Public Class AutoprovProfile
        Public Property SchemeGUID As String
        Public Property Params As New List(Of String)
    End Class

    Namespace DB

        Public Class ninja_keys_license_codes
            Public Property GUID As String
            Public Property CustomerGUID As String
            Public Property ShopCustomerGUID As String
            Public Property ShopInvoiceGUID As String
            Public Property ShopArticleGUID As String
            Public Property CustomerNumber As String
            Public Property InvoiceNumber As String
            Public Property SchemeGUID As String
            Public Property BrandID As String
            Public Property RequestedOn As Date
            Public Property LicenseKey As String
            Public Property LicenseCounter As Integer
            Public Property Factor As Single
            Public Property IsActive As Boolean
            Public Property IsTestKey As Boolean
            Public Property LicenseDate As Date
            Public Property ValidUntil As Date
            Public Property Firstname As String
            Public Property Lastname As String
            Public Property Company As String
            Public Property CustomerNumber2 As String
            Public Property CreatedDate As Date
            Public Property ChangedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_params
            Public Property GUID As String
            Public Property LicenseCodeGUID As String
            Public Property Params As String
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_phoneids
            Public Property GUID As String
            Public Property LicenseKey As Integer
            Public Property PhoneId As String
            Public Property MD5 As String
            Public Property PhoneStatus As String
            Public Property SoftwareVersion As Integer
            Public Property LocalIP As Integer
            Public Property WinUser As String
            Public Property LastVersionUpdate As Date
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_logs
            Public Property GUID As String
            Public Property LicenseKey As Integer
            Public Property PhoneId As String
            Public Property SoftwareVersion As Integer
            Public Property PhoneStatus As String
            Public Property Reason As Boolean
            Public Property ReasonString As String
            Public Property CreatedDate As Date
            Public Property RoboTimeStamp As Date
        End Class

        Public Class ninja_keys_license_codes_phoneids_deletes
            Public Property PhoneIdGUID As String
            Public Property LicenseKey As Integer
            Public Property PhoneId As String
        End Class

    End Namespace

End Namespace
