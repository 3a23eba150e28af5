Imports Xunit
Imports iMESException
Imports Newtonsoft.Json.Linq

' Mono 6.8 can crash (SIGSEGV in the runtime) when test classes start their first calls on several threads at once: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The login check (refused: no licence can be read) and the login sessions on TBLLOGININFO.</summary>
Public Class LoginTests

    <Fact>
    Public Sub Login_is_refused_without_a_session_and_without_a_readable_licence()
        ' One NewId keys the user, computer, session and licence folder, so tests share no rows
        ' and cleanup can delete by these keys.
        Dim id As String = NewId()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "licx" & id)
        ' The folder exists but holds no licence file yet, which makes the licence lookup in it
        ' fail with "Not Found".
        IO.Directory.CreateDirectory(dir)
        Try
            ' Using disposes both objects even when an assert throws, and the Finally block then
            ' removes the session row and the folder.
            Using sec As New clsUSRSecurity, info As New clsUSRLoginInfo
                Dim ex As MESException = Assert.Throws(Of MESException)(Function() sec.ChkUserSecurity(id, "pw", "PC" & id, "S" & id, dir))
                ' No login row exists yet for session "S" & id, and this code comes back before
                ' the missing licence is reported, so the session check runs first.
                Assert.Equal("0000-200091", ex.ErrorCode)

                ' Once the session row exists, the refusal moves on to the next step, which is the
                ' missing licence file.
                info.AddLoginInfo("S" & id)
                ex = Assert.Throws(Of MESException)(Function() sec.ChkUserSecurity(id, "pw", "PC" & id, "S" & id, dir))
                Assert.Equal("0000-203088", ex.ErrorCode)
                Assert.StartsWith("iMESLicenses.licx [%Not Found%]", ex.Message)
                ' The _json variant reports the same refusal as JSON with lower-case "code" and
                ' "exception" fields instead of throwing.
                Dim reply As JObject = JObject.Parse(sec.ChkUserSecurity_json(id, "pw", "PC" & id, "S" & id, dir))
                Assert.Equal("0000-203088", reply("code").ToString)
                Assert.StartsWith("iMESLicenses.licx [%Not Found%]", reply("exception").ToString)

                ' A licence file is read with the placeholder keys: nothing passes (004's code 0000-000000).
                IO.File.WriteAllText(IO.Path.Combine(dir, "iMESLicenses.licx"), Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(id & "&AllowUser&0&2999/12/31")))
                ' Assert.Throws(Of Exception) needs exactly System.Exception here, not
                ' MESException, and its message starts with the licence reader's code.
                Assert.StartsWith("0000-000000", Assert.Throws(Of Exception)(Function() sec.ChkUserSecurity(id, "pw", "PC" & id, "S" & id, dir)).Message)
                ' After the refused login the session row's UserNo is still null, so no user was
                ' attached to it.
                Assert.True(IsDBNull(info.ShowLoginInfo("S" & id).Tables(0).Rows(0)("UserNo")))
            End Using
        Finally
            ' This delete goes by session id and simply matches nothing if the row was never
            ' added.
            Sql("Delete From TBLLOGININFO Where SessionID = :p0", "S" & id)
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub Login_session_is_added_given_a_user_loaded_refreshed_synced_and_cleared()
        Dim id As String = NewId()
        Try
            ' PwdErrorCount starts at 2 so that the check after EditLoginInfo can show it was
            ' reset to 0.
            Sql("Insert Into tblUSRUserBasis (UserNo, UserName, UserLevel, IssueState, PwdErrorCount) Values (:p0, 'Session user', 1, 2, 2)", id)
            Using info As New clsUSRLoginInfo
                info.AddLoginInfo("S1" & id)
                info.AddLoginInfo("S2" & id)
                info.EditLoginInfo("S1" & id, id, "PC" & id)
                ' The second session gets another user number on the same computer, which gives
                ' the later sync a session to remove.
                info.EditLoginInfo("S2" & id, "X" & id, "PC" & id)
                Assert.Equal(0, CInt(Table("Select PwdErrorCount From tblUSRUserBasis Where UserNo = :p0", id).Rows(0)(0)))

                Dim rows As DataRowCollection = info.ShowLoginInfo("S1" & id).Tables(0).Rows
                Assert.Equal(id, rows(0)("UserNo"))
                Assert.Equal("Session user", rows(0)("UserName"))
                ' The text "Null" is passed in place of a session id, and the user's session is
                ' found through user and computer.
                Assert.Contains("S1" & id, info.LoadLoginInfo("Null", id, "PC" & id))
                ' Other tests' sessions may share the table, so only a lower bound is checked.
                Assert.True(info.GetUserCount() >= 2)

                ' Moving the idle time five hours back makes the refresh visible: afterwards the
                ' time must lie within the last two minutes.
                Sql("Update TBLLOGININFO Set R_IdleTime = :p0 Where SessionID = :p1", Now.AddHours(-5), "S1" & id)
                info.RefreshIdleTime("S1" & id)
                Assert.True(CDate(info.ShowLoginInfo("S1" & id).Tables(0).Rows(0)("R_IdleTime")) > Now.AddMinutes(-2))

                ' Sync keeps only this user's session on the computer.
                info.SyncLoginInfo("PC" & id, id, "S1" & id)
                ' With "Null" for both session and user, only the computer filters, and the count
                ' of one shows that S2 was removed.
                Assert.Equal(1, info.ShowLoginInfo("Null", "Null", "PC" & id).Tables(0).Rows.Count)

                ' Code "0" reports success, and the count of zero that follows shows the session
                ' left the computer's list.
                Assert.Equal("0", JObject.Parse(info.ClearLoginInfo_json("S1" & id))("code").ToString)
                Assert.Equal(0, info.ShowLoginInfo("Null", "Null", "PC" & id).Tables(0).Rows.Count)
            End Using
        Finally
            ' Both sessions are listed because S2 stays behind if an assert fails before the sync.
            Sql("Delete From TBLLOGININFO Where SessionID In (:p0, :p1)", "S1" & id, "S2" & id)
            Sql("Delete From tblUSRUserBasis Where UserNo = :p0", id)
        End Try
    End Sub

End Class
