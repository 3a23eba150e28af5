Imports velvaNex.Base

''' <summary>The message dialogs of the client parts (015, 005, 009): an MES error with its code, or a plain message, [%KEY%] markers translated in LanguageMode.</summary>
Public Class ExceptionManager

    Public Enum UserErrorDefaultButton
        Button1
        OK
    End Enum

    ''' <summary>Language of the translated messages, set by the client.</summary>
    Public Shared LanguageMode As String = ""

    Public Shared Function iMESShowDialog(ByVal Code As String, ByVal SysMsg As String, ByVal Stack As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon,
                                          Optional ByVal DefaultButton As UserErrorDefaultButton = UserErrorDefaultButton.Button1, Optional ByVal Title As String = "") As DialogResult
        Dim strMsg As String = iMESComSubroutine.TranslateMsg(SysMsg, LanguageMode, "") & vbCrLf & "(" & Code & ")"
        Return MessageBox.Show(strMsg, Title, Buttons, Icon, MessageBoxDefaultButton.Button1)
    End Function

    Public Shared Function iMESMsgBoxShowDialog(ByVal Prompt As String, ByVal Style As MsgBoxStyle, ByVal Title As Object) As MsgBoxResult
        Return MsgBox(iMESComSubroutine.TranslateMsg(Prompt, LanguageMode, ""), Style, Title)
    End Function

End Class
