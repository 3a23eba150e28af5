Imports Xunit
Imports iMESException
Imports Newtonsoft.Json.Linq

''' <summary>Users, groups, deputies, privileges and exception items of clsUSRSecurity.</summary>
Public Class UserTests

    <Fact>
    Public Sub User_is_added_activated_changed_checked_and_removed()
        Dim id As String = NewId()
        Try
            ' The department row comes first so that the join in
            ' LoadUserSecurityJoinDepartmentName has a name to return.
            Sql("Insert Into tblUSRDepartmentBasis (DepartmentNo, DepartmentName) Values (:p0, 'Dept')", "D" & id)
            Using sec As New clsUSRSecurity
                sec.AddUserSecurity(id, 1, "pw1", "First", 0, DepartmentNo:="D" & id)
                ' The lower-case user number still matches, so the validity check is expected to
                ' ignore case.
                Assert.True(sec.ChkUserValid(id.ToLower))
                ' Not issued yet: no level, no password check.
                Assert.Equal("0000-200021", Assert.Throws(Of MESException)(Function() sec.GetUserLevel(id)).ErrorCode)
                ' Issue state 2 lets the level be read, and it is the 1 given to AddUserSecurity.
                sec.SetUserSecurityIssueState(id, 2)
                Assert.Equal(1, sec.GetUserLevel(id))

                ' Named arguments pass only the fields being changed: level, password and name.
                sec.EditUserSecurity(id, UserLevel:=2, Password:="pw2", UserName:="Second")
                Assert.Equal("Second", sec.GetUserSecurity(id)("UserName"))
                ' The result is XML with upper-case element names, one of them the joined
                ' department name.
                Assert.Contains("<DEPARTMENTNAME>Dept</DEPARTMENTNAME>", sec.LoadUserSecurityJoinDepartmentName(id))

                ' The new password passes and the result holds the new name, while the old
                ' password is refused with 0000-202415.
                Assert.Contains("Second", sec.ChkUserPassword(id, "pw2"))
                Assert.Equal("0000-202415", Assert.Throws(Of MESException)(Function() sec.ChkUserPassword(id, "pw1")).ErrorCode)
                ' Test_Connection takes JSON with a userno field and answers code "0" for a user
                ' that exists.
                Assert.Equal("0", JObject.Parse(sec.Test_Connection("{""userno"":""" & id & """}"))("code").ToString)

                sec.DelUserSecurity(id)
                Assert.False(sec.ChkUserValid(id))
            End Using
        Finally
            ' The Finally block deletes by key again in case a failed assert skipped
            ' DelUserSecurity.
            Sql("Delete From tblUSRUserBasis Where UserNo = :p0", id)
            Sql("Delete From tblUSRDepartmentBasis Where DepartmentNo = :p0", "D" & id)
        End Try
    End Sub

    <Fact>
    Public Sub Groups_and_deputies_are_set_listed_and_removed()
        Dim id As String = NewId()
        Dim deputy As String = "A" & id
        Try
            Using sec As New clsUSRSecurity
                sec.AddUserGroup(id, "G1" & id)
                sec.AddUserGroup(id, "G2" & id)
                Assert.True(sec.ChkGroupUser("G1" & id, id, 0))
                Assert.Contains("G2" & id, sec.LoadUserGroup(id))

                ' The deputy gets the user's groups, marked as held for the user.
                sec.SetUserAgent(id, deputy, Now.AddDays(7))
                Assert.Contains(deputy, sec.LoadUserAgent(id))
                ' Passing AgentOf limits the result to the groups the deputy holds for this user,
                ' which is both groups.
                Assert.Equal(2, sec.ShowUserGroup(deputy, AgentOf:=id).Tables(0).Rows.Count)
                ' Removing the deputy also removes the groups it was given, so the deputy is left
                ' with none.
                sec.DelUserAgent(id, deputy)
                Assert.Equal(0, sec.ShowUserAgent(id).Tables(0).Rows.Count)
                Assert.Equal(0, sec.ShowUserGroup(deputy).Tables(0).Rows.Count)

                ' The additional condition narrows the delete.
                sec.DelUserGroup(id, "G1" & id, "<additional><condition>AgentOf = 'X'</condition></additional>")
                Assert.True(sec.ChkGroupUser("G1" & id, id, 0))
                sec.DelUserGroup(id, "G1" & id)
                Assert.False(sec.ChkGroupUser("G1" & id, id, 0))
            End Using
        Finally
            ' The deputy's number is cleaned up as well, because SetUserAgent wrote group rows
            ' under it.
            Sql("Delete From tblUSRUserGroup Where UserNo In (:p0, :p1)", id, deputy)
            Sql("Delete From tblUSRUserAgent Where UserNo = :p0", id)
        End Try
    End Sub

    <Fact>
    Public Sub Privileges_give_controlled_functions_and_their_usable_controls()
        Dim id As String = NewId()
        Try
            ' The user is inserted directly with IssueState 2, so it counts as issued without
            ' going through AddUserSecurity.
            Sql("Insert Into tblUSRUserBasis (UserNo, UserName, UserLevel, IssueState) Values (:p0, 'Priv', 1, 2)", id)
            Sql("Insert Into tblUSRUserGroup (UserNo, GroupNo, GroupType, AgentOf) Values (:p0, :p1, 0, 'NA')", id, "G" & id)
            ' F1 has ControlPriv 1 and one control row, and F2 has ControlPriv 0, so only F1 is
            ' controlled and only F1 lists btnSave.
            Sql("Insert Into tblUSRGroupPriv (GroupNo, PrivNo, PrivType, ControlPriv) Values (:p0, :p1, 0, 1)", "G" & id, "F1" & id)
            Sql("Insert Into tblUSRGroupPriv (GroupNo, PrivNo, PrivType, ControlPriv) Values (:p0, :p1, 0, 0)", "G" & id, "F2" & id)
            Sql("Insert Into tblUSRGroupPrivControl (GroupNo, PrivNo, ControlName) Values (:p0, :p1, 'btnSave')", "G" & id, "F1" & id)
            Using sec As New clsUSRSecurity
                Assert.True(sec.ChkUserFunctionControlPriv(id, "F1" & id))
                Assert.False(sec.ChkUserFunctionControlPriv(id, "F2" & id))
                Assert.False(sec.ChkUserFunctionControlPriv(id, "F1" & id, "OTHER"))
                Assert.Contains("btnSave", sec.LoadUserFormUsableControl(id, "F1" & id))
                Assert.DoesNotContain("btnSave", sec.LoadUserFormUsableControl(id, "F2" & id))
                ' An unknown user is not answered with False; it throws 0000-200002.
                Assert.Equal("0000-200002", Assert.Throws(Of MESException)(Function() sec.ChkUserFunctionControlPriv("X" & id, "F1" & id)).ErrorCode)
            End Using
        Finally
            ' Deletes run in the reverse order of the inserts, keyed by the group or the user.
            Sql("Delete From tblUSRGroupPrivControl Where GroupNo = :p0", "G" & id)
            Sql("Delete From tblUSRGroupPriv Where GroupNo = :p0", "G" & id)
            Sql("Delete From tblUSRUserGroup Where UserNo = :p0", id)
            Sql("Delete From tblUSRUserBasis Where UserNo = :p0", id)
        End Try
    End Sub

    <Fact>
    Public Sub Exception_item_is_added_changed_listed_and_removed()
        Dim id As String = NewId()
        Try
            Using sec As New clsUSRSecurity
                sec.AddExceptionBasis(id, "Scratch", "tester")
                ' The edit replaces the reason and the reviser, which the XML read back shows
                ' under upper-case tags.
                sec.EditExceptionBasis(id, "Crack", "reviser", Now)
                Dim xml As String = sec.LoadExceptionBasis(id)
                Assert.Contains("<EXCEPREASON>Crack</EXCEPREASON>", xml)
                Assert.Contains("<REVISER>reviser</REVISER>", xml)
                sec.DelExceptionBasis(id)
                ' After the delete the key no longer appears anywhere in the XML.
                Assert.DoesNotContain(id, sec.LoadExceptionBasis(id))
            End Using
        Finally
            Sql("Delete From tblUSRExceptionItemBasis Where ExceptionItemNo = :p0", id)
        End Try
    End Sub

    <Fact>
    Public Sub A_quote_in_a_user_operation_or_function_number_is_a_value_and_not_sql()
        Dim id As String = NewId()
        ' Placed into a statement as text, this value would close the quote and add a condition
        ' that is true for each row, so each check below must treat it as a literal value.
        Dim always As String = "X' Or '1'='1"
        Try
            Sql("Insert Into tblUSRUserBasis (UserNo, UserName, UserLevel, IssueState) Values (:p0, 'Priv', 1, 2)", id)
            Sql("Insert Into tblUSRUserGroup (UserNo, GroupNo, GroupType, AgentOf) Values (:p0, :p1, 0, 'NA')", id, "G" & id)
            ' The OPPRIV entry of PRIVTYPE holds '1', the same value as this privilege row's
            ' PrivType.
            Sql("Insert Into tblUSRGroupPriv (GroupNo, PrivNo, PrivType, ControlPriv) Values (:p0, :p1, 1, 1)", "G" & id, "OP" & id)
            Sql("Insert Into tblSYSFunction (FunctionNo, ModuleNo, PrivOption) Values (:p0, 'M', 1)", "F" & id)
            Sql("Insert Into tblSYSParameter (ParameterType, ParameterNo, ParameterValue) Values ('PRIVTYPE', 'OPPRIV', '1')")
            Using sec As New clsUSRSecurity
                ' Both the user number and the name contain a quote, and add, edit, read and
                ' delete must all keep them as they are.
                sec.AddUserSecurity(id & "'Q", 1, "pw", "O'Neil", 0)
                sec.EditUserSecurity(id & "'Q", UserName:="O'Brien")
                Assert.Equal("O'Brien", sec.GetUserSecurity(id & "'Q")("UserName"))
                sec.DelUserSecurity(id & "'Q")
                Assert.False(sec.ChkUserValid(id & "'Q"))
                sec.AddUserGroup(id, "G'" & id)
                Assert.True(sec.ChkGroupUser("G'" & id, id, 0))
                sec.SetUserAgent(id, "A'" & id, Now.AddDays(1))
                Assert.Contains("A'" & id, sec.LoadUserAgent(id))
                sec.DelUserAgent(id, "A'" & id)
                ' Removing the deputy also removes the quoted group it had been given.
                Assert.False(sec.ChkGroupUser("G'" & id, "A'" & id, 0))
                Assert.False(sec.ChkUserValid(always))
                ' A number that would widen the condition to this user's row is refused as an
                ' unknown user with 0000-200003.
                Assert.Equal("0000-200003", Assert.Throws(Of MESException)(Function() sec.GetUserLevel("X' Or UserNo='" & id)).ErrorCode)
                ' The quoted text gets code 00000-9999, not the "0" that an existing user gets.
                Assert.Equal("00000-9999", JObject.Parse(sec.Test_Connection("{""userno"":""" & always & """}"))("code").ToString)
                Assert.True(sec.ChkUserOPPriv(id, "OP" & id))
                Assert.False(sec.ChkUserOPPriv(id, always))
                Assert.False(sec.ChkUserFunctionControlPriv(id, always))
                Assert.Contains("F" & id, sec.LoadUserPriv(id, FunctionNo:="F" & id))
                ' Only the exact function number lists F & id, and the text with ") Or (" matches
                ' nothing.
                Assert.DoesNotContain("F" & id, sec.LoadUserPriv(id, FunctionNo:="Y') Or ('1'='1"))
            End Using
        Finally
            Sql("Delete From tblSYSParameter Where ParameterType = 'PRIVTYPE' And ParameterNo = 'OPPRIV'")
            Sql("Delete From tblSYSFunction Where FunctionNo = :p0", "F" & id)
            Sql("Delete From tblUSRGroupPriv Where GroupNo = :p0", "G" & id)
            ' The deputy's groups are stored under the quoted deputy number, so it is cleaned up
            ' together with the user.
            Sql("Delete From tblUSRUserGroup Where UserNo In (:p0, :p1)", id, "A'" & id)
            Sql("Delete From tblUSRUserAgent Where UserNo = :p0", id)
            Sql("Delete From tblUSRUserBasis Where UserNo In (:p0, :p1)", id, id & "'Q")
        End Try
    End Sub

End Class
