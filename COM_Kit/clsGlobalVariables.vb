''' <summary>The client's session values the COM_Kit helpers and 015 read, set by the client program.</summary>
Public Class clsGlobalVariables
    Public Shared gComputerName As String
    Public Shared gLanguageMode As String
    Public Shared gAppPath As String
    Public Shared gSettingMode As String = ""
    Public Shared gEnableSSL As Boolean = False
End Class
