''' <summary>
''' Tests Queries.Licensing against the licence codes and phone id tables in a fresh database
''' holding every table. Phones renders each phone row as GUID, key, id and MD5, so the assertions
''' show which rows a call changed. Md5Hex computes the hash expected where an id is rewritten.
''' </summary>
Public Class LicensingTests

    ''' <summary>
    ''' Lowercase hex MD5 of the UTF-8 bytes, the form expected in a rewritten MD5 column.
    ''' </summary>
    Private Shared Function Md5Hex(text As String) As String
        Using md5 As MD5 = MD5.Create()
            Return String.Concat(md5.ComputeHash(Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    Private Shared Function Phones() As List(Of String)
        ' CONCAT_WS is MySQL syntax, so these tests use the MySQL database.
        Return Column("SELECT CONCAT_WS(' ', GUID, LicenseKey, PhoneId, MD5) FROM ninja_keys_license_codes_phoneids ORDER BY GUID")
    End Function

    <Fact>
    Public Sub PhoneIdChangesByGuidOrByKeyAndOldId()
        NewDatabase()
        Insert("ninja_keys_license_codes_phoneids", "GUID", "P1", "LicenseKey", 100, "PhoneId", "aa", "MD5", "x")
        Insert("ninja_keys_license_codes_phoneids", "GUID", "P2", "LicenseKey", 100, "PhoneId", "bb", "MD5", "x")
        Insert("ninja_keys_license_codes_phoneids", "GUID", "P3", "LicenseKey", 101, "PhoneId", "aa", "MD5", "x")
        ' By GUID, only P2 changes.
        Assert.True(Queries.Licensing.UpdatePhoneID("P2", "new2"))
        ' By key "100" and old id "aa", P1 changes but P3 does not, since it has key 101. The
        ' untouched row keeps MD5 "x".
        Assert.True(Queries.Licensing.UpdatePhoneID("100", "aa", "new1"))
        Assert.Equal({"P1 100 new1 " & Md5Hex("new1"), "P2 100 new2 " & Md5Hex("new2"), "P3 101 aa x"}, Phones())
    End Sub

    ''' <summary>
    ''' Key 100 is an active test key of scheme S with phone ids "left" and a 40-character id;
    ''' key 200 is an inactive key of S with phone id "p200".
    ''' </summary>
    Private Shared ReadOnly LongId As String = New String("x"c, 40)

    Private Shared Sub Keys()
        NewDatabase()
        Insert("ninja_keys_license_codes", "GUID", "K1", "SchemeGUID", "S", "LicenseKey", "100", "IsActive", 1, "IsTestKey", 1)
        Insert("ninja_keys_license_codes", "GUID", "K2", "SchemeGUID", "S", "LicenseKey", "200", "IsActive", 0, "IsTestKey", 0)
        Insert("ninja_keys_license_codes_phoneids", "GUID", "P1", "LicenseKey", 100, "PhoneId", "left", "MD5", "x")
        Insert("ninja_keys_license_codes_phoneids", "GUID", "P2", "LicenseKey", 100, "PhoneId", LongId, "MD5", "x")
        Insert("ninja_keys_license_codes_phoneids", "GUID", "P3", "LicenseKey", 200, "PhoneId", "p200", "MD5", "x")
    End Sub

    <Fact>
    Public Sub KeysAreFoundByEitherIdAndBindTheFullId()
        Keys()
        ' Key 100 is found through the old id "left", and P1 is rebound to "full-id" with its
        ' hash.
        Assert.Equal("100", Queries.Licensing.GetTestLicenseKey("S", "full-id", "left"))
        ' p200 belongs to the inactive, non-test key 200, so no test key is returned; a different
        ' scheme also gives "".
        Assert.Equal("", Queries.Licensing.GetTestLicenseKey("S", "p200", ""))
        Assert.Equal("", Queries.Licensing.GetTestLicenseKey("other", "full-id", ""))
        ' The existing key is found by p200 even though it is inactive, and P3's hash is
        ' recomputed.
        Assert.Equal("200", Queries.Licensing.GetExistingLicenseKey("S", "p200", "none"))
        ' A stored id longer than 36 characters is kept.
        Assert.Equal("100", Queries.Licensing.GetExistingLicenseKey("S", "another-id", LongId))
        Assert.Equal({"P1 100 full-id " & Md5Hex("full-id"), "P2 100 " & LongId & " x", "P3 200 p200 " & Md5Hex("p200")}, Phones())
    End Sub

    <Fact>
    Public Sub BrandLicenceIsAnyKeyOfTheSchemeWithThePhone()
        Keys()
        ' True through the third argument p200. The call with a different scheme gives false.
        Assert.True(Queries.Licensing.HasBrandLicense("S", "none", "p200"))
        Assert.False(Queries.Licensing.HasBrandLicense("other", "p200", "left"))
    End Sub

End Class
