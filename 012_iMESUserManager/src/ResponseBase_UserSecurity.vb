' Holds the result of a login or security call, including user, session, level, reset flags and
' error fields. CombineRsponseMessage turns it into JSON. Pairs added with AddDynamicProperty are
' written as extra top-level JSON properties.
Imports velvaNex.Base

Public Class ResponseBase_UserSecurity

    Dim objSetting As New velvaNex.Settings.AppSettings
    Public Property username As String
    ''' <summary>
    ''' 登入第一次或重設密碼 才會=1，否則都是0
    ''' </summary>
    Public Property userlevel As Int16
    Public Property sessionid As String

    ''' <summary>
    ''' 重設密碼要強制使用者更新密碼
    ''' </summary>
    Public Property changedate As Boolean = False

    ''' <summary>
    ''' 重設密碼要強制使用者更新密碼
    ''' </summary>
    Public Property resetpassword As Boolean = False

    Public Property code As String = "0"
    Public Property exception As String
    ''' <summary>
    ''' 翻譯後的訊息
    ''' </summary>
    Public Property message As String
    Public Property stacktrace As String
    Public Property guard_server_check_day As Boolean = False

    Public Function CombineRsponseMessage(pUserSecurity As ResponseBase_UserSecurity, LanguageMode As String) As String

        Try
        Catch ex As Exception
            ' On an exception, code becomes 0000-999999 and the exception text fills both
            ' exception and message, so the returned JSON still reports the failure.
            pUserSecurity.code = "0000-999999"
            pUserSecurity.exception = ex.Message
            pUserSecurity.message = ex.Message
            pUserSecurity.stacktrace = ex.StackTrace
        End Try

        Return Newtonsoft.Json.JsonConvert.SerializeObject(pUserSecurity)
    End Function

    ''' <summary>
    ''' JsonExtensionData makes Newtonsoft write each entry as its own property, so key "role" with
    ''' value "x" appears as "role":"x".
    ''' </summary>
    <Newtonsoft.Json.JsonExtensionData>
    Private _additionalData As IDictionary(Of String, Newtonsoft.Json.Linq.JToken) = New Dictionary(Of String, Newtonsoft.Json.Linq.JToken)

    Public Sub AddDynamicProperty(ByVal key As String, ByVal value As String)
        ' Reusing a key overwrites the earlier value, and the String is implicitly converted to a
        ' JToken.
        _additionalData(key) = value
    End Sub
End Class
