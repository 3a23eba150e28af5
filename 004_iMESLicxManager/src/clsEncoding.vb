Imports System.IO

Public Class clsEncoding
    ''' <summary>
    ''' Encodes the key in two passes, LicenseEncoding2 then LicenseEncoding, and writes the result
    ''' to a new file; the default "Null" stands for licenses.licx in the current directory.
    ''' </summary>
    Public Sub WriteLicenseToFile(ByVal LicenseKeyString As String, Optional ByVal FullFileName As String = "Null")

        Dim intI As Integer
        Dim tmpStr As String

        If FullFileName = "Null" Then
            FullFileName = "licenses.licx"
        End If
        ' The existing file is deleted first because FileMode.CreateNew throws if the file is
        ' already there.
        If IO.File.Exists(FullFileName) Then
            IO.File.Delete(FullFileName)
        End If
        Dim fs As New IO.FileStream(FullFileName, FileMode.CreateNew)
        Dim sw As New IO.BinaryWriter(fs)
        Try
            tmpStr = LicenseEncoding2(LicenseKeyString)
            LicenseKeyString = LicenseEncoding(tmpStr)

            ' BinaryWriter.Write(String) puts a length prefix before each one-character string, so
            ' a 1 byte comes before every Base64 character in the file.
            For intI = 0 To LicenseKeyString.Length - 1
                sw.Write(LicenseKeyString.Substring(intI, 1))
            Next intI
        Catch ex As Exception
            Throw New Exception("Save License File Fail!")
        Finally
            sw.Close()
            fs.Close()
        End Try
    End Sub

    '將輸入字串進行編碼並且反轉
    Public Function LicenseEncoding(ByRef LicenseKey As String) As String
        ' Reverses the text, takes its ASCII bytes, Base64-encodes them and reverses again: "AB"
        ' becomes "BA", then bytes 66 65, then "QkE=", and finally "=EkQ".
        Return StrReverse(System.Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(StrReverse(LicenseKey))))
    End Function

    Public Function LicenseEncoding2(ByRef LicenseKey As String) As String
        Dim varchar, vartemp, vartmp1 As String
        Dim inti As Integer
        Dim byte_key, byte_in, byte_out As Integer
        Dim l As Integer

        ' Character n of the input is XORed with character n of g_Key, so g_Key must be at least
        ' as long as the input, because Asc of the empty Mid past its end throws; ASCII.GetBytes
        ' then writes any result above 127 as "?".
        l = Len(LicenseKey)
        For inti = 1 To l
            byte_key = Asc(Mid(g_Key, inti, 1))
            byte_in = Asc(Mid(LicenseKey, inti, 1))
            byte_out = byte_key Xor byte_in
            vartmp1 = CStr(byte_out)
            vartemp = vartemp & Chr(CInt(vartmp1))
        Next inti

        varchar = System.Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(vartemp))
        Return varchar

    End Function


    '將輸入字串進行編碼並且反轉
    Public Function PasswordEncoding(ByVal InputString As String) As String
        Dim midString As String
        Dim FinalString As String

        Try
            midString = LicenseEncoding2(InputString)
            FinalString = LicenseEncoding(midString)

            Return FinalString
        Catch ex As Exception
            Throw New Exception("Password be Encoded Error!!")
        End Try
    End Function


End Class
