''' <summary>
''' The password rules applied at login. funChkUserSecurity reads the tblSYSParameter rows of
''' ParameterType 'PasswordRule' and, for each, calls the public method named by its ParameterNo,
''' with ParameterValue set to the row's value and Args holding the user's tblUSRUserBasis columns
''' plus _Input_P (the password given), _Decoding_P (the stored password, decoded), _ComputerName
''' and tblSysParameter (the rule rows).
''' </summary>
Public Class clsUserLockRule

    Public ParameterValue As String
    Public Args As Dictionary(Of String, Object)

    ''' <summary>
    ''' ParameterNo 'PasswordChangeDays': a password not changed for more than ParameterValue days
    ''' locks the user (LockStatus 1) and refuses the login.
    ''' </summary>
    Public Function PasswordChangeDays() As clsUserLockRuleResult
        Dim result As New clsUserLockRuleResult
        Dim intDays As Integer = CInt(ParameterValue)
        If intDays > 0 AndAlso Not IsDBNull(Args("ChangeDate")) Then
            If CDate(Args("ChangeDate")).AddDays(intDays) < Now Then
                result.Sqls.Add("Update tblUSRUserBasis Set LockStatus = 1 Where UserNo = ?||" & Args("UserNo").ToString)
                result.Info.Add("changedate", "True")
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' ParameterNo 'PasswordErrorTimes': a wrong password raises PwdErrorCount; reaching
    ''' ParameterValue wrong tries locks the user (LockStatus 2) and refuses the login.
    ''' A successful login sets PwdErrorCount back to 0 (clsUSRLoginInfo.EditLoginInfo).
    ''' </summary>
    Public Function PasswordErrorTimes() As clsUserLockRuleResult
        Dim result As New clsUserLockRuleResult
        If Args("_Input_P").ToString <> Args("_Decoding_P").ToString Then
            Dim intCount As Integer = If(IsDBNull(Args("PwdErrorCount")), 0, CInt(Args("PwdErrorCount"))) + 1
            result.Sqls.Add("Update tblUSRUserBasis Set PwdErrorCount = PwdErrorCount + 1 Where UserNo = ?||" & Args("UserNo").ToString)
            If CInt(ParameterValue) > 0 AndAlso intCount >= CInt(ParameterValue) Then
                result.Sqls.Add("Update tblUSRUserBasis Set LockStatus = 2 Where UserNo = ?||" & Args("UserNo").ToString)
                result.Info.Add("pwderrorlock", intCount.ToString)
            End If
        End If
        Return result
    End Function

End Class

''' <summary>
''' What a password rule gives back: statements run after the login check whether it passes or
''' not, and reply entries (changedate, pwderrorlock refuse the login; any other key is passed on
''' in the login reply).
''' </summary>
Public Class clsUserLockRuleResult
    Public Sqls As New List(Of String)
    Public Info As New Dictionary(Of String, String)
End Class
