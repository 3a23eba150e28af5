' Helpers for the file-access classes: one turns Base64 text into a UTF-8 string, and one turns a
' file wildcard into an anchored regular expression. An enum of handler kinds and an EventArgs
' class carrying certificate-validation details sit beside them.
Imports System.Text

Module modDecode

    ''' <summary>
    ''' Text that is not valid Base64 makes FromBase64String throw, and the exception goes to the
    ''' caller.
    ''' </summary>
    Public Function funDeCoding_Base64(ByVal EncodedText As String) As String
        Try
            Return System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(EncodedText))
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' A wildcard pattern as a regular expression for a whole file name: "?" is any one character,
    ''' "*" any run of characters.
    ''' </summary>
    Public Function funWildcardToRegex(ByVal pSearchPattern As String) As String
        ' Regex symbols are escaped before "?" and "*" are rewritten, so the "." produced for "?"
        ' is not escaped itself. For example, "a?.txt" becomes "^a.\.txt$".
        pSearchPattern = pSearchPattern.Replace(".", "\.").Replace("+", "\+").Replace("^", "\^").Replace("$", "\$").Replace("[", "\[").Replace("]", "\]")
        pSearchPattern = pSearchPattern.Replace("(", "\(").Replace(")", "\)").Replace("{", "\{").Replace("}", "\}").Replace("?", ".").Replace("*", ".*")
        Return "^" & pSearchPattern & "$"
    End Function

End Module

Public Enum FileHandlerType

    FTP
    SFTP
    FTPS

End Enum

Public Class FileAccessFtpSslValidationEventArgs
    Inherits EventArgs

    Public Property Accept As Boolean
    Public Property Certificate As System.Security.Cryptography.X509Certificates.X509Certificate
    Public Property Chain As System.Security.Cryptography.X509Certificates.X509Chain
    Public Property PolicyErrorMessage As String
    Public Property PolicyErrors As System.Net.Security.SslPolicyErrors

End Class
