Imports System.Security.Cryptography

''' <summary>
''' Loads a license from a Base64 file. It TripleDES-decrypts the file with the shared hex key and
''' IV, undoes a scramble of decimal code points, and splits the text on "&amp;" into the fields
''' that GetLicenseInfo returns.
''' </summary>
Public Class clsLicense

#Region "Fields"

    Private _fullfilename As String = "iMESLicenses.licx"
    Private _separateChar As String = "&"

    ''' <summary>
    ''' These sentinels have the same values as the modCoding defaults and stay in place for any
    ''' optional field the file leaves out.
    ''' </summary>
    Private _databaseid As String = "Null"
    Private _userid As String = "Null"
    Private _licenselimit As Integer = -999
    Private _expireddate As Date = #12/31/1900#
    Private _creator As String = "Null"
    Private _creatdate As Date = #12/31/1900#
    Private _securitycode As String = "N/A"

    'License Info
    Private Shared _Key As String = "<LICENSE_KEY_HEX>"
    ''' <summary>
    ''' _Key and _IV are hex digits, two per byte, which BitStr_ToBytes2 parses.
    ''' </summary>
    Private Shared _IV As String = "<LICENSE_IV_HEX>"

#End Region

#Region "Public Structure"

    Public Structure LicenseInfo
        Public DatabaseID As String
        Public UserID As String
        Public LicenseLimit As Integer
        Public ExpiredDate As Date
        Public Creator As String
        Public CreatDate As Date
        Public SecurityCode As String
    End Structure

#End Region

#Region "Properties"

    ReadOnly Property SeparateChar() As String
        Get
            Return _separateChar
        End Get
    End Property

    ReadOnly Property GetLicenseInfo() As LicenseInfo
        Get
            ' A new structure is filled on every read, so changing the returned copy leaves this
            ' object's fields as they are.
            Dim tmpLicensInfo As New LicenseInfo

            tmpLicensInfo.DatabaseID = _databaseid
            tmpLicensInfo.UserID = _userid
            tmpLicensInfo.LicenseLimit = _licenselimit
            tmpLicensInfo.ExpiredDate = _expireddate
            tmpLicensInfo.Creator = _creator
            tmpLicensInfo.CreatDate = _creatdate
            tmpLicensInfo.SecurityCode = _securitycode

            Return tmpLicensInfo
        End Get
    End Property

    Property FullFileName() As String
        Get
            Return _fullfilename
        End Get
        Set(ByVal value As String)
            _fullfilename = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Sub ReadLicenseFromFile()

        ' Set FullFileName first. Fields assigned before a failing conversion keep their new
        ' values, and the rethrow carries only the inner message.
        Dim tmpFullFileName As String = _fullfilename
        Dim tmpReadFromFile As String

        Try
            If IO.File.Exists(tmpFullFileName) = False Then
                Throw New Exception("License File Not Found!")
            End If

            Using tmpFileStream As New IO.FileStream(tmpFullFileName, IO.FileMode.Open, IO.FileAccess.Read)
                Dim sr As New System.IO.StreamReader(tmpFileStream, System.Text.Encoding.GetEncoding("utf-8"))

                tmpReadFromFile = sr.ReadToEnd()
                tmpFileStream.Close()
            End Using

            Dim tmpDecryptString As String = DecryptString(tmpReadFromFile)
            ' CChar takes the first character of SeparateChar, which is "&".
            Dim tmpListArray() As String = tmpDecryptString.Split(CChar(SeparateChar))

            ' The first four fields are required, in order: database ID, user ID, limit and expiry
            ' date. With exactly four, creator, creation date and security code keep their
            ' defaults, and CInt or CDate throw on text they cannot convert.
            If tmpListArray.Length >= 4 Then
                _databaseid = tmpListArray(0).ToString
                _userid = tmpListArray(1).ToString
                _licenselimit = CInt(tmpListArray(2))
                _expireddate = CDate(tmpListArray(3))
            Else
                Throw New Exception("Invalid License File!")
            End If
            If tmpListArray.Length >= 5 Then _creator = tmpListArray(4)
            If tmpListArray.Length >= 6 Then _creatdate = CDate(tmpListArray(5))
            If tmpListArray.Length >= 7 Then _securitycode = tmpListArray(6)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally

        End Try

    End Sub

#End Region

#Region "Private Methods"

    Private Shared Function DecryptString(ByVal _InputString As String) As String
        Try
            ' Errors from Decrypt or ReverseAndChange already start with "0000-000000", so the
            ' message thrown here carries that prefix twice.
            Return ReverseAndChange(Decrypt(_InputString, _Key, _IV))
        Catch ex As Exception
            Throw New Exception("0000-000000" & ex.Message)
        End Try
    End Function

    Private Shared Function Decrypt(ByVal _InputString As String, ByVal _Key As String, ByVal _IV As String) As String
        Try
            ' The file text must be valid Base64. The provider's defaults apply, CBC mode with
            ' PKCS7 padding, and StreamReader reads the plaintext as UTF-8.
            Dim cipherText As Byte() = Convert.FromBase64String(_InputString)
            Dim rm As New TripleDESCryptoServiceProvider

            ' TripleDES takes only a 16- or 24-byte key and an 8-byte IV, so the hex strings need
            ' 32 or 48 digits and 16 digits.
            rm.Key = BitStr_ToBytes2(_Key)
            rm.IV = BitStr_ToBytes2(_IV)

            Dim decryptObj As ICryptoTransform = rm.CreateDecryptor()
            Dim memoryStream As New IO.MemoryStream(cipherText)
            Dim cryptoStream As New CryptoStream(memoryStream, decryptObj, CryptoStreamMode.Read)
            Dim Reader As New IO.StreamReader(cryptoStream)

            Return Reader.ReadToEnd()
        Catch ex As FormatException
            Throw New Exception("0000-000000" & ex.Message)
        Catch ex As CryptographicException
            Throw New Exception("0000-000000" & ex.Message)
        Catch ex As Exception
            Throw New Exception("0000-000000" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The text is reversed character by character, split on spaces into integers, and each
    ''' adjacent pair is swapped before the numbers become characters. For example, "56 66" reverses
    ''' to "66 65", swaps to 65 66, and returns "AB".
    ''' </summary>
    Private Shared Function ReverseAndChange(ByVal Reverse As String) As String
        Try
            If String.IsNullOrEmpty(Reverse) Then Reverse = ""
            Dim i As Integer
            Dim temp_i As Integer
            Dim chrTemp(Reverse.Length - 1) As Char

            For i = 0 To Reverse.Length - 1
                chrTemp(i) = Reverse.Chars(Reverse.Length - 1 - i)
            Next i

            Reverse = New String(chrTemp).Trim

            ' Empty input or doubled spaces leave an empty entry, and Convert.ToInt32 then throws.
            Dim strArray() As String = Reverse.Split(" "c)
            Dim UBoundArray As Integer = strArray.Length

            Dim intArray(UBoundArray - 1) As Integer
            For i = 0 To UBoundArray - 1
                intArray(i) = Convert.ToInt32(strArray(i))
            Next i

            Dim byte_Integer1(UBoundArray - 1) As Integer
            Dim byte_Integer2(UBoundArray - 1) As Integer
            '目的在拆分出合併的byte
            For i = 0 To UBoundArray - 1 Step 2
                byte_Integer1(i) = intArray(i)
            Next i

            For i = 1 To UBoundArray - 1 Step 2
                byte_Integer2(i) = intArray(i)
            Next i

            ' Each step moves an odd-slot value into the even slot before it and the even value
            ' into that odd slot, while the other array holds zero there. Summing then turns a0 a1
            ' a2 a3 into a1 a0 a3 a2, and an odd last value stays put.
            For i = 1 To UBoundArray - 1
                temp_i = byte_Integer1(i - 1)
                byte_Integer1(i - 1) = byte_Integer2(i)
                byte_Integer2(i) = temp_i
            Next i
            Reverse = ""
            Dim strArray_Result(UBoundArray - 1) As String

            For i = 0 To UBoundArray - 1
                intArray(i) = byte_Integer1(i) + byte_Integer2(i)
                ' ConvertFromUtf32 throws for values outside the Unicode range or inside the
                ' surrogate range.
                strArray_Result(i) = Char.ConvertFromUtf32(intArray(i))
                Reverse = Reverse + strArray_Result(i)
            Next i

        Catch ex As Exception
            Throw New Exception("0000-000000" & ex.Message)
        End Try
        Return Reverse
    End Function

    Private Shared Function BitStr_ToBytes(ByVal bit_str As String) As Byte()
        ' Each dash-separated part is parsed as hex, so "0A-FF" gives bytes 10 and 255.
        Dim bs() As String = bit_str.Split("-"c)
        Dim bytes(bs.Length - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Byte.Parse(bs(i), Globalization.NumberStyles.AllowHexSpecifier)
        Next i
        Return bytes
    End Function

    Private Shared Function BitStr_ToBytes2(ByVal bit_str As String) As Byte()
        Dim i As Integer

        ' Inserting from the right keeps the earlier positions valid: "0AFF10" becomes "0AFF-10"
        ' and then "0A-FF-10", so an even digit count is expected.
        For i = (bit_str.Length \ 2) - 1 To 1 Step -1
            bit_str = bit_str.Insert(i * 2, "-")
        Next i

        Return BitStr_ToBytes(bit_str)
    End Function

#End Region

End Class
