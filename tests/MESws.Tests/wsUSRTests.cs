/*
 * Calls wsUSR operations through the shared service client and checks their effect on the login
 * and user tables. Each test first writes its own rows keyed by the computer and user keys, then
 * invokes an operation with ws.Client().invokeSrv. It then checks either the returned XML (success
 * flag, exception code and message) or the rows left behind, read through Service.Rows. Dispose
 * removes everything those keys touched, so tests do not see each other's rows.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml;
using velvaNex.Base;
using Xunit;

namespace MESws.Tests
{
    /// <summary>wsUSR as 009/010/015 call it, on 012's tables.</summary>
    [Collection("service")]
    public class wsUSRTests : IDisposable
    {
        readonly Service ws;
        /// <summary>
        /// Every row a test writes must carry one of these keys, or a computer name that starts
        /// with computer, because Dispose deletes by them alone.
        /// </summary>
        readonly string computer = Service.Key("TWSPC"), user = Service.Key("TWSU");

        public wsUSRTests(Service ws) { this.ws = ws; }

        public void Dispose()
        {
            // Like with a trailing % also removes rows on computer + "B" and any other computer
            // name built on the key.
            Service.Sql("Delete From tblLoginInfo Where ComputerName Like $1", computer + "%");
            Service.Sql("Delete From tblUSRUserBasis Where UserNo = $1", user);
            Service.Sql("Delete From tblUSRUserGroup Where UserNo = $1", user);
        }

        /// <summary>
        /// Writes the session row directly instead of logging in. LoginTime and R_IdleTime get the
        /// same fixed past timestamp, so a RefreshIdleTime to now shows up as a change. A null pc
        /// falls back to the test's computer.
        /// </summary>
        string Login(string user, string pc = null)
        {
            string session = Service.Key("TWSS");
            Service.Sql("Insert Into tblLoginInfo (SessionID, UserNo, ComputerName, LoginTime, R_IdleTime) Values ($1, $2, $3, $4, $4)",
                        session, user, pc ?? computer, new DateTime(2026, 1, 1, 8, 0, 0));
            return session;
        }

        /// <summary>
        /// Returns 0 or 1, since each session key is unique to one Login call.
        /// </summary>
        int Sessions(string session) =>
            Service.Rows("Select SessionID From tblLoginInfo Where SessionID = $1", session).Rows.Count;

        [Fact]
        public void LoadLoginInfo_returns_the_session_row_as_the_DataSet_009_reads()
        {
            string session = Login(user);
            // A second session on another computer name must not be returned, which the
            // Assert.Single below relies on.
            Login(user, computer + "B");
            XmlDocument doc = Service.Xml(ws.Client().invokeSrv("wsUSR.LoadLoginInfo",
                new object[] { Service.Request("ComputerName", computer) }));

            Assert.True(iMESComXML.chkExecutionSuccess(doc));
            // The reply carries the table as name, schema and value nodes under
            // returnvalue/loadlogininfo.
            XmlNode rv = doc.GetElementsByTagName("returnvalue")[0].SelectSingleNode("loadlogininfo");
            var ds = new DataSet();
            // Reads the schema before the data, so the table and its columns exist with their
            // types when the rows are loaded.
            ds.ReadXmlSchema(new StringReader(rv.SelectSingleNode("schema").InnerXml));
            ds.ReadXml(new StringReader(rv.SelectSingleNode("value").InnerXml));
            DataRow row = Assert.Single(ds.Tables[rv.SelectSingleNode("name").InnerXml].Rows.Cast<DataRow>());
            // The columns come back with upper-case names.
            Assert.Equal(new[] { computer, user, session }, new[] { row["COMPUTERNAME"], row["USERNO"], row["SESSIONID"] });
        }

        [Fact]
        public void ClearLofinInfo_deletes_the_session_SyncLofinInfo_the_others_of_the_computer()
        {
            // a and b are two sessions of the same user on the same computer; c is another user on
            // that computer.
            string a = Login(user), b = Login(user), c = Login("TWSOTHER");
            Assert.True(iMESComXML.chkExecutionSuccess(Service.Xml(ws.Client().invokeSrv("wsUSR.ClearLofinInfo",
                new object[] { Service.Request("SessionID", a) }))));
            // Clearing a leaves b and c, so only the given session is deleted.
            Assert.Equal(new[] { 0, 1, 1 }, new[] { Sessions(a), Sessions(b), Sessions(c) });

            Assert.True(iMESComXML.chkExecutionSuccess(Service.Xml(ws.Client().invokeSrv("wsUSR.SyncLofinInfo",
                new object[] { Service.Request("ComputerName", computer, "UserNo", user, "SessionID", b) }))));
            // Syncing with b keeps b and removes c, the other user's session on the same computer.
            Assert.Equal(new[] { 1, 0 }, new[] { Sessions(b), Sessions(c) });
        }

        [Fact]
        public void RefreshIdleTime_sets_the_idle_time_of_the_session_to_now()
        {
            string session = Login(user);
            Assert.True(iMESComXML.chkExecutionSuccess(Service.Xml(ws.Client().invokeSrv("wsUSR.RefreshIdleTime",
                new object[] { Service.Request("SessionID", session) }))));
            var idle = (DateTime)Service.Rows("Select R_IdleTime From tblLoginInfo Where SessionID = $1", session).Rows[0][0];
            // Compared with local DateTime.Now within a minute, because Login set the idle time
            // far in the past.
            Assert.True(Math.Abs((DateTime.Now - idle).TotalMinutes) < 1);
        }

        [Fact]
        public void ChkUserSecurity_is_refused_without_a_licence_with_code_and_message()
        {
            string session = Login(user);
            XmlDocument doc = Service.Xml(ws.Client().invokeSrv("wsUSR.ChkUserSecurity",
                new object[] { Service.Request("UserNo", user, "Password", "pw", "ComputerName", computer, "SessionID", session) }));

            // The call fails because no licence file is found; the code and the start of the
            // system message identify that case.
            Assert.False(iMESComXML.chkExecutionSuccess(doc));
            Assert.Equal("0000-203088", iMESComXML.GetExceptionCode(doc));
            Assert.StartsWith("iMESLicenses.licx [%Not Found%]", iMESComXML.GetExceptionSysMsg(doc));
        }

        [Fact]
        public void IdentityUserInGroup_and_LoadUserLevel_UltraGrid_answer_015_from_the_user_tables()
        {
            // Gives the user level 3 and membership of ISSUESTATEEDITORS, the values the calls
            // below must return.
            Service.Sql("Insert Into tblUSRUserBasis (UserNo, UserName, UserLevel, IssueState) Values ($1, 'Test', 3, 2)", user);
            Service.Sql("Insert Into tblUSRUserGroup (UserNo, GroupNo, GroupType) Values ($1, 'ISSUESTATEEDITORS', 0)", user);
            var c = ws.Client();

            // These operations take plain arguments instead of a Service.Request, and invokeSrv
            // returns the bool or int itself rather than XML.
            Assert.Equal(true, c.invokeSrv("wsUSR.IdentityUserInGroup", new object[] { user, "ISSUESTATEEDITORS" }));
            Assert.Equal(false, c.invokeSrv("wsUSR.IdentityUserInGroup", new object[] { user, "OTHERGROUP" }));
            Assert.Equal(3, c.invokeSrv("wsUSR.LoadUserLevel_UltraGrid", new object[] { user }));
        }
    }
}
