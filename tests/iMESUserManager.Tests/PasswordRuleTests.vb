Imports Xunit
Imports velvaNex.DataBase

''' <summary>
''' The password rules, started behind the licence check the way funChkUserSecurity runs them: the
''' method named by the rule's ParameterNo, with the user's row as Args, its statements executed after.
''' </summary>
Public Class PasswordRuleTests

    ''' <summary>
    ''' Apply fills Args with the typed password under _Input_P, each column of the user's row by
    ''' its name, and the decoded password under _Decoding_P. It then calls the rule method named by
    ''' parameterNo through reflection and runs the returned statements together.
    ''' </summary>
    Private Shared Function Apply(ByVal parameterNo As String, ByVal parameterValue As String, ByVal userNo As String, ByVal inputPassword As String) As clsUserLockRuleResult
        ' The keys ignore case, so a rule can look up a column in any letter case.
        Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        args.Add("_Input_P", inputPassword)
        Dim row As DataRow = Table("Select * From tblUSRUserBasis Where UserNo = :p0", userNo).Rows(0)
        For Each col As DataColumn In row.Table.Columns
            args.Add(col.ColumnName, row(col))
        Next
        ' The decoded password is fixed as "pw", the value AddUserSecurity stored, so input "pw"
        ' passes and "bad" counts as wrong.
        args.Add("_Decoding_P", "pw")
        Dim rule As New clsUserLockRule With {.ParameterValue = parameterValue, .Args = args}
        ' GetMethod returns Nothing for a name that is not a public method, and Invoke then
        ' throws, so parameterNo must name a method of clsUserLockRule.
        Dim result As clsUserLockRuleResult = GetType(clsUserLockRule).GetMethod(parameterNo).Invoke(rule, Nothing)
        Dim sqls As New Collection
        For Each s As String In result.Sqls
            sqls.Add(s)
        Next
        ' Statements run only when the rule returned some, and the counts read back afterwards
        ' depend on this.
        If sqls.Count > 0 Then iMESSql.ExecuteSQLNoneQuery_UPD(DbType, Conn, sqls)
        Return result
    End Function

    ''' <summary>
    ''' The column name goes into the statement text itself, so it must be a real column of
    ''' tblUSRUserBasis.
    ''' </summary>
    Private Shared Function UserValue(ByVal userNo As String, ByVal column As String) As Integer
        Return CInt(Table("Select " & column & " From tblUSRUserBasis Where UserNo = :p0", userNo).Rows(0)(0))
    End Function

    <Fact>
    Public Sub Wrong_passwords_count_up_and_lock_at_the_limit()
        Dim id As String = NewId()
        Try
            Using sec As New clsUSRSecurity
                sec.AddUserSecurity(id, 1, "pw", "Rule", 0)
            End Using
            ' The right password returns no statements, so PwdErrorCount stays at the 0 that
            ' AddUserSecurity set.
            Assert.Empty(Apply("PasswordErrorTimes", "3", id, "pw").Sqls)

            ' The wrong-password steps with limit 3 go like this: count 0 to 1 with no info, then
            ' 1 to 2 with LockStatus still 0, then 2 to 3, which reaches the limit.
            Assert.Empty(Apply("PasswordErrorTimes", "3", id, "bad").Info)
            Apply("PasswordErrorTimes", "3", id, "bad")
            Assert.Equal(2, UserValue(id, "PwdErrorCount"))
            Assert.Equal(0, UserValue(id, "LockStatus"))

            ' At the limit, Info holds "pwderrorlock" = "3" and LockStatus becomes 2.
            Assert.Equal("3", Apply("PasswordErrorTimes", "3", id, "bad").Info("pwderrorlock"))
            Assert.Equal(3, UserValue(id, "PwdErrorCount"))
            Assert.Equal(2, UserValue(id, "LockStatus"))
        Finally
            Sql("Delete From tblUSRUserBasis Where UserNo = :p0", id)
        End Try
    End Sub

    <Fact>
    Public Sub A_password_older_than_the_limit_locks_the_user()
        Dim id As String = NewId()
        Try
            Using sec As New clsUSRSecurity
                sec.AddUserSecurity(id, 1, "pw", "Rule", 0)
            End Using
            ' A change date 20 days back passes the 30-day limit but breaks the 10-day one, which
            ' sets LockStatus 1, not the 2 of the error lock.
            Sql("Update tblUSRUserBasis Set ChangeDate = :p0 Where UserNo = :p1", Now.AddDays(-20), id)
            Assert.Empty(Apply("PasswordChangeDays", "30", id, "pw").Info)
            Assert.Equal(0, UserValue(id, "LockStatus"))

            Assert.Equal("True", Apply("PasswordChangeDays", "10", id, "pw").Info("changedate"))
            Assert.Equal(1, UserValue(id, "LockStatus"))
        Finally
            Sql("Delete From tblUSRUserBasis Where UserNo = :p0", id)
        End Try
    End Sub

End Class
