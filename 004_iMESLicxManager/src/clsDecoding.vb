'The inverse of clsEncoding: the same steps in reverse order, with the same key (modCoding.g_Key).
Public Class clsDecoding

    '反轉後解碼 (inverse of clsEncoding.LicenseEncoding)
    Public Function LicenseDecoding(ByRef LicenseKey As String) As String
        Return StrReverse(System.Text.Encoding.ASCII.GetString(System.Convert.FromBase64String(StrReverse(LicenseKey))))
    End Function

    'Inverse of clsEncoding.LicenseEncoding2: Base64 decode, then XOR each char with g_Key.
    Public Function LicenseDecoding2(ByRef LicenseKey As String) As String
        Dim vartemp As String = ""
        Dim varchar As String
        Dim inti As Integer
        Dim byte_key, byte_in, byte_out As Integer

        varchar = System.Text.Encoding.ASCII.GetString(System.Convert.FromBase64String(LicenseKey))
        For inti = 1 To Len(varchar)
            byte_key = Asc(Mid(g_Key, inti, 1))
            byte_in = Asc(Mid(varchar, inti, 1))
            byte_out = byte_key Xor byte_in
            vartemp = vartemp & Chr(byte_out)
        Next inti

        Return vartemp
    End Function

    'Inverse of clsEncoding.PasswordEncoding.
    Public Function PasswordDecoding(ByVal InputString As String) As String
        Dim midString As String

        Try
            midString = LicenseDecoding(InputString)
            Return LicenseDecoding2(midString)
        Catch ex As Exception
            Throw New Exception("Password be Decoded Error!!")
        End Try
    End Function

End Class
