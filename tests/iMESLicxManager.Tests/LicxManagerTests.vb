Imports System.IO
Imports Xunit
Imports iMESLicxManager

Public Class LicxManagerTests

    <Fact>
    Public Sub Reading_a_licence_file_is_refused_with_the_keys_as_they_stand()
        ' The temp file name carries a fresh GUID, so repeated or concurrent runs never meet each
        ' other's file, and the Finally block deletes it even when an assert fails.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "licx_" & Guid.NewGuid().ToString("N") & ".licx")
        Try
            ' The content is valid base64 of a 32-character text, so the file decodes and the
            ' refusal has to come from the keys, not from unreadable input.
            File.WriteAllText(path, Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("0123456789abcdef0123456789abcdef")))
            Dim lic As New clsLicense
            lic.FullFileName = path
            ' ThrowsAny accepts any exception type because only the message prefix is checked.
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() lic.ReadLicenseFromFile())
            Assert.StartsWith("0000-000000", ex.Message)
            ' nothing of the file was taken
            Assert.Equal("Null", lic.GetLicenseInfo.DatabaseID)
            Assert.Equal(-999, lic.GetLicenseInfo.LicenseLimit)
            Assert.Equal("N/A", lic.GetLicenseInfo.SecurityCode)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Missing_licence_file_is_reported()
        Dim lic As New clsLicense
        ' The GUID folder is never created, so this path cannot exist.
        lic.FullFileName = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "iMESLicenses.licx")
        Assert.Equal("License File Not Found!", Assert.ThrowsAny(Of Exception)(Sub() lic.ReadLicenseFromFile()).Message)
    End Sub

    <Fact>
    Public Sub Password_decoding_inverts_password_encoding()
        Dim enc As New clsEncoding
        Dim dec As New clsDecoding
        Dim stored = enc.PasswordEncoding("mes#01")
        Assert.NotEqual("mes#01", stored)
        Assert.Equal("mes#01", dec.PasswordDecoding(stored))
        ' the XOR step alone, as 012 uses it for login passwords ("sso" & UserNo)
        Dim sso = "ssoU01"
        Assert.Equal(sso, dec.LicenseDecoding2(enc.LicenseEncoding2(sso)))
        ' Input that is not base64 is expected to surface only as this one fixed message, whatever
        ' the underlying error was.
        Assert.Equal("Password be Decoded Error!!", Assert.ThrowsAny(Of Exception)(Function() dec.PasswordDecoding("not base64!")).Message)
    End Sub

End Class
