/*
 * Tests wsSYS calls against data of each test's own: event logging, reading a numeric system
 * parameter, and setting IssueState on the grid row that matches a condition table. One key per
 * test instance serves as log key, parameter number, form name and scratch-table suffix. Dispose
 * deletes those rows and drops the table Grid may have created.
 */
using System;
using System.Data;
using System.Xml;
using velvaNex.Base;
using Xunit;

namespace MESws.Tests
{
    /// <summary>wsSYS as 010 and 015 call it.</summary>
    [Collection("service")]
    public class wsSYSTests : IDisposable
    {
        readonly Service ws;
        /// <summary>
        /// Key adds only hex digits to the prefix, so t_ plus the lower-cased key is a plain
        /// identifier needing no quotes.
        /// </summary>
        readonly string key = Service.Key("TWS");

        public wsSYSTests(Service ws) { this.ws = ws; }

        public void Dispose()
        {
            Service.Sql("Delete From tblSYSEventLog Where KeyValue = $1", key);
            Service.Sql("Delete From tblSYSParameter Where ParameterNo = $1", key);
            Service.Sql("Delete From tblSYSIssueStateForm Where FormName = $1", key);
            // If Exists, because only the two IssueState tests create the table.
            Service.Sql("Drop Table If Exists t_" + key.ToLower());
        }

        [Fact]
        public void AddEventLog_writes_the_event_with_user_computer_and_key()
        {
            string request = iMESComXML.CombineXMLRequest(iMESComXML.CombineXMLIdentity("TWS-PC", "TWSUSER", DateTime.Now.ToString()),
                iMESComXML.CombineXMLParameter("description", "Description", "String", "login", "") +
                iMESComXML.CombineXMLParameter("keyfield", "KeyField", "String", "SessionID", "") +
                iMESComXML.CombineXMLParameter("keyvalue", "KeyValue", "String", key, ""));
            Assert.True(iMESComXML.chkExecutionSuccess(Service.Xml(ws.Client().invokeSrv("wsSYS.AddEventLog", new object[] { request }))));

            // ItemArray follows the column order of this select.
            DataRow r = Service.Rows("Select UserId, ComputerName, KeyField, Description From tblSYSEventLog Where KeyValue = $1", key).Rows[0];
            Assert.Equal(new object[] { "TWSUSER", "TWS-PC", "SessionID", "login" }, r.ItemArray);
        }

        [Fact]
        public void GetParameterValue_UltraGrid_returns_the_parameter_as_a_number_and_0_when_unset()
        {
            Service.Sql("Insert Into tblSYSParameter (ParameterType, ParameterNo, ParameterValue) Values ('SysInfo', $1, '1')", key);
            // The result is a boxed int: 1 for the stored text "1", and 0 for a parameter number
            // with no row.
            Assert.Equal(1, ws.Client().invokeSrv("wsSYS.GetParameterValue_UltraGrid", new object[] { key, "TWSUSER" }));
            Assert.Equal(0, ws.Client().invokeSrv("wsSYS.GetParameterValue_UltraGrid", new object[] { key + "X", "TWSUSER" }));
        }

        /// <summary>The form's table with two rows; the Condition table as 015 builds it from the first row.</summary>
        DataTable Grid()
        {
            string t = "t_" + key.ToLower();
            Service.Sql("Create Table " + t + " (ItemNo varchar(50), Qty integer, IssueState integer, Note varchar(50))");
            // The doubled quote stores the item number as A'1. Both rows share Qty 5 and
            // IssueState 2, so only ItemNo tells them apart.
            Service.Sql("Insert Into " + t + " Values ('A''1', 5, 2, 'n'), ('B2', 5, 2, 'n')");
            Service.Sql("Insert Into tblSYSIssueStateForm (FormName, TableName) Values ($1, $2)", key, t);
            var c = new DataTable("Condition");
            c.Columns.Add("Key", typeof(string));
            c.Columns.Add("Value", typeof(string));
            // Condition values are SQL literals, quoted with the apostrophe doubled as in the
            // insert. UserName has no table column, and the calls must still succeed with it
            // present.
            c.Rows.Add("ItemNo", "'A''1'");
            c.Rows.Add("Qty", "5");
            c.Rows.Add("IssueState", "2");
            c.Rows.Add("UserName", "'a grid column that is not in the table'");
            return c;
        }

        DataTable Table() => Service.Rows("Select ItemNo, IssueState, Note From t_" + key.ToLower() + " Order By ItemNo");

        [Fact]
        public void ExeChangeIssueState_UltraGrid_sets_IssueState_on_the_row_of_the_condition()
        {
            DataTable condition = Grid();
            // The second argument, 0, is the IssueState the matching row ends up with.
            XmlDocument doc = Service.Xml(ws.Client().invokeSrv_DataTableParameter("wsSYS.ExeChangeIssueState_UltraGrid",
                new object[] { key, 0, "TWSUSER", "en", "TWS-PC", null }, ref condition));

            Assert.True(iMESComXML.chkExecutionSuccess(doc));
            DataTable t = Table();
            // Only A'1 matches ItemNo, Qty and IssueState together; B2 keeps state 2.
            Assert.Equal(new object[] { "A'1", 0, "n" }, t.Rows[0].ItemArray);
            Assert.Equal(new object[] { "B2", 2, "n" }, t.Rows[1].ItemArray);
        }

        [Fact]
        public void ExeChangeIssueState_UltraGrid_AddXml_also_sets_the_additional_fields()
        {
            DataTable condition = Grid();
            // The additional XML also sets Note to "changed" on the matched row, while B2 keeps
            // "n".
            string add = iMESComXML.CombineXMLAdditional(iMESComXML.CombineAddXML_Edit("Note", "String", "changed"));
            XmlDocument doc = Service.Xml(ws.Client().invokeSrv_DataTableParameter("wsSYS.ExeChangeIssueState_UltraGrid_AddXml",
                new object[] { key, 0, "TWSUSER", add, "en", "TWS-PC", null }, ref condition));

            Assert.True(iMESComXML.chkExecutionSuccess(doc));
            Assert.Equal(new object[] { "A'1", 0, "changed" }, Table().Rows[0].ItemArray);
            Assert.Equal(new object[] { "B2", 2, "n" }, Table().Rows[1].ItemArray);
        }
    }
}
