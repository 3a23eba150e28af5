' Response envelope with user, session and error fields. CombineRsponseMessage translates the
' exception text on failure and returns the object as JSON.
Imports velvaNex.Base

Public Class iMESResponseBase

    Dim objSetting As New velvaNex.Settings.AppSettings
    Public Property username As String
    Public Property sessionid As String
    Public Property code As String = "0"
    Public Property exception As String
    ''' <summary>
    ''' 翻譯後的訊息
    ''' </summary>
    Public Property message As String
    Public Property stacktrace As String
    Public Function CombineRsponseMessage(oResponse As iMESResponseBase, LanguageMode As String) As String

        Try
            ' Any code other than "0" has its exception text translated for LanguageMode, using
            ' the ResourceDir setting, and then passed through iMESComXML.CInput.
            If oResponse.code <> "0" Then
                'Exception
                oResponse.exception = iMESComXML.CInput(iMESComSubroutine.TranslateMsg(oResponse.exception, LanguageMode,
                                                                                       CStr(objSetting("ResourceDir"))))

            End If
        Catch ex As Exception
            ' If translation throws, the error fields are replaced with code 0000-999999 and that
            ' exception's details.
            oResponse.code = "0000-999999"
            oResponse.exception = ex.Message
            oResponse.message = ex.Message
            oResponse.stacktrace = ex.StackTrace
        End Try

        Return Newtonsoft.Json.JsonConvert.SerializeObject(oResponse)


    End Function


End Class
