/*
 * Integration tests of the project-base library against a database and the local file system. They
 * run one at a time because settings caches and singletons are shared across the assembly. The
 * Seed fixture first deletes every row its T029-prefixed keys could match, then inserts config,
 * menu and error-code rows before any test loads a cache. It cleans again on disposal, including
 * the log folder. Each test exercises one part of the library and checks the rows, files or
 * controls it produced: DAO queries and config lookup, event, maintain and exception logs, batched
 * transactions, calendar and shifts, formula evaluation, files and spreadsheets, page titles,
 * error codes, mail, a wait form, and list binding.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using Core.DataObject;
using NPOI.HSSF.UserModel;
using velvaNex.Base.ProjectBase;
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.EventLog.PGSQL;
using velvaNex.Base.ProjectBase.Mail;
using velvaNex.Base.ProjectBase.ProjectConfig.PGSQL;
using velvaNex.Base.ProjectBase.ProjectException;
using velvaNex.Base.ProjectBase.Utility;
using velvaNex.Base.ProjectBase.Utility.Windows;
using Xunit;
using WinForms = System.Windows.Forms;
using WebControls = System.Web.UI.WebControls;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace velvaNexBaseProjectBase.Tests
{
    /// <summary>
    /// Rows of project T029 (appSetting ModelName) the jobs read, written before the settings
    /// caches load and removed afterwards with everything the tests wrote.
    /// </summary>
    public class Seed : IDisposable
    {
        /// <summary>
        /// A relative path. The tests read process and exception logs from here, and Clean deletes
        /// it.
        /// </summary>
        public const string LogDir = "velvaNexBaseProjectBase-tests-logs";

        /// <summary>
        /// Clean runs first, so rows left by an interrupted run don't duplicate the seed.
        /// </summary>
        public Seed()
        {
            Clean();
            Run("INSERT INTO tb_system_config (project_name, config_name, config_string) VALUES ('T029', 'SYS_GridBackColor', '240,248,255')");
            // The same config name under COMMON (5) and under the project (7), used for the
            // precedence check in the DAO test.
            Run("INSERT INTO tb_system_config (project_name, config_name, config_value) VALUES ('COMMON', 'T029Size', 5), ('T029', 'T029Size', 7)");
            Run("INSERT INTO tbsystemmenu (title, description, url, functionid) VALUES ('T029 Orders', 'orders', '/T029/OrderList.aspx', 'T029F1')");
            Run("INSERT INTO tbsystemerrorcode (errorcode, errormessage, errortype) VALUES ('T029-E01', 'Lot not found', 'E')");
        }

        public static DataTable Query(string sql, params object[] values)
        {
            using (var db = new SimpleDataObject("MES", false))
                return db.GetDataTableBySql(sql, values.Select((v, i) => db.Base_GetDbParamInstance("@p" + i, v)).ToList());
        }

        static void Run(string sql)
        {
            using (var db = new SimpleDataObject("MES", false)) db.ExecuteNonQuery(sql);
        }

        void Clean()
        {
            // The prefix match also covers the T029-DAO rows and the marker rows of other tests,
            // because they use T029 or a T029- name as project. The config_name clause removes the
            // COMMON row of T029Size.
            Run("DELETE FROM tb_system_config WHERE project_name LIKE 'T029%' OR config_name = 'T029Size'");
            Run("DELETE FROM tb_system_event_log WHERE form_name LIKE 'T029%'");
            Run("DELETE FROM tb_system_maintain_log WHERE project_name = 'T029'");
            Run("DELETE FROM tb_system_exception WHERE function_name LIKE 'T029%'");
            Run("DELETE FROM tbsystemmenu WHERE functionid LIKE 'T029%'");
            Run("DELETE FROM tbsystemerrorcode WHERE errorcode LIKE 'T029%'");
            if (Directory.Exists(LogDir)) Directory.Delete(LogDir, true);
        }

        public void Dispose() { Clean(); }
    }

    public class ProjectBaseTests : IClassFixture<Seed>
    {
        /// <summary>
        /// Builds a row of project T029-DAO whose config_string is "s" plus the value; for example,
        /// 3 gives "s3".
        /// </summary>
        static CDOtb_system_config Config(string name, decimal value) =>
            new CDOtb_system_config { project_name = "T029-DAO", config_name = name, config_value = value, config_string = "s" + value };

        [Fact]
        public void Dao_ListJsonTableAndPageCountWithConditions()
        {
            var dao = new DAOtb_system_config();
            // Add returns the number of rows written, one per object.
            Assert.Equal(5, dao.Add(new List<CDOtb_system_config> { Config("K1", 1), Config("K2", 2), Config("K3", 3), Config("K4", 4), Config("K5", 5) }));

            // A new condition object for each query, so every Query call starts from the same
            // condition.
            CDOtb_system_config Condition()
            {
                var c = new CDOtb_system_config { project_name = "T029-DAO" };
                // The range includes both ends, so values 2 to 4 select K2, K3 and K4.
                c.Base_AddConditionByBetween("config_value", 2m, 4m);
                return c;
            }

            var list = (List<CDOtb_system_config>)dao.Query(Condition());
            Assert.Equal(new[] { "K2", "K3", "K4" }, list.Select(x => x.config_name).ToArray());
            Assert.Equal(3m, list[1].config_value);

            var table = (DataTable)dao.Query(Condition(), new QueryRelatedInfo { ReturnType = ReturnMode.DataTable });
            Assert.Equal(3, table.Rows.Count);

            // Page 2 of size 2 over K2, K3 and K4 holds only K4.
            string page2 = (string)dao.Query(Condition(), new QueryRelatedInfo { ReturnType = ReturnMode.Json, PageNum = 2, PageSize = 2 });
            Assert.Contains("\"config_name\":\"K4\"", page2);
            Assert.DoesNotContain("\"K2\"", page2);

            // Page size from tb_system_config (db/seed.sql: PageDisplaySize = 10 for project COMMON).
            Assert.Contains("{\"count\":\"1\",\"TotalCount\":\"3\"", (string)dao.Query(Condition(), new QueryRelatedInfo { ReturnType = ReturnMode.PageCount }));
            Assert.Equal(10m, DBConfig.GetInstance().GetValue("PageDisplaySize"));
            // The project's own value wins over the COMMON one of the same name.
            Assert.Equal(7m, DBConfig.GetInstance().GetValue("T029Size"));
            Assert.Equal("240,248,255", DBConfig.GetInstance().GetContent("SYS_GridBackColor"));
        }

        [Fact]
        public void SaveEventLog_WritesRow()
        {
            string desc = "lot released " + Guid.NewGuid();
            // LogLevelMode.Event is expected to be stored as log level 2.
            EventLogUtility.GetInstance().SaveEventLog("T029Form", "Release", desc, LogLevelMode.Event, "tester");
            DataTable rows = Seed.Query("SELECT form_text, log_level, insert_man FROM tb_system_event_log WHERE log_desc = @p0", desc);
            Assert.Single(rows.Rows);
            Assert.Equal("Release|2|tester", rows.Rows[0][0] + "|" + rows.Rows[0][1] + "|" + rows.Rows[0][2]);
        }

        [Fact]
        public void MaintainLog_WrittenForEachChangeAndFailure()
        {
            string marker = "T029-ML-" + Guid.NewGuid().ToString("N").Substring(0, 8);
            using (var db = new DBBase())
            {
                // This insert succeeds and is expected to be logged with mode I.
                db.ExecuteNonQuery("INSERT INTO tb_system_config (project_name, config_name) VALUES (@p, 'X')", false,
                    new List<IDbDataParameter> { db.Base_GetDbParamInstance("@p", marker) });
                // A statement failing three times is logged once, as 'E', and then thrown.
                Assert.Throws<SqlErrorException>(() => db.ExecuteNonQuery("INSERT INTO tb_system_config (sid) VALUES ('" + marker + "')", null, 3));
            }
            DataTable rows = Seed.Query("SELECT maintain_mode, maintain_context, work_process FROM tb_system_maintain_log WHERE project_name = 'T029' AND maintain_context LIKE @p0 ORDER BY sid", "%" + marker + "%");
            // Ordered by sid, the successful insert comes before the failure.
            Assert.Equal(new[] { "I", "E" }, rows.Rows.Cast<DataRow>().Select(r => (string)r[0]).ToArray());
            Assert.Contains("INSERT INTO tb_system_config", (string)rows.Rows[0][1]);
            // work_process is expected to hold the folder of the library assembly.
            Assert.Equal(Path.GetDirectoryName(typeof(DBBase).Assembly.Location), rows.Rows[0][2]);
        }

        [Fact]
        public void MultiTransaction_CommitsAllBatchesOrNone()
        {
            string marker = "T029-MT-" + Guid.NewGuid().ToString("N").Substring(0, 8);
            string insert = "INSERT INTO tb_system_config (project_name, config_name) VALUES ('T029', '" + marker + "')";
            Func<DataTable> rows = () => Seed.Query("SELECT config_name FROM tb_system_config WHERE config_name = @p0", marker);
            using (var handler = new MultiTransactionHandler(2))
            {
                // "...;" weighs 2 and goes out as a batch at once; the rest goes at Flush.
                handler.BeginTransaction();
                handler.AppendCommand(insert + ";", "tb_system_config");
                handler.AppendCommand(insert, "tb_system_config");
                // Flush is expected to return 2, one per insert, and both rows are then readable.
                Assert.Equal(2, handler.Flush());
                Assert.Equal(2, rows().Rows.Count);

                handler.BeginTransaction();
                handler.AppendCommand(insert + ";", "tb_system_config");
                handler.AppendCommand("INSERT INTO tb_system_config (sid) VALUES ('x')", "tb_system_config");
                Assert.ThrowsAny<Exception>(() => handler.Flush());
            }
            // Still 2 rows: the failed transaction's first insert did not remain, even though it
            // was sent before Flush.
            Assert.Equal(2, rows().Rows.Count);
        }

        [Fact]
        public void PgsqlExceptionHandler_WritesTableAndLogFile()
        {
            string message = "T029 boom " + Guid.NewGuid();
            // The inner exception's message must reach the error_exception column, and the
            // function name and outer message must reach the log file.
            ProjectException_PGSQL().HandlerException(new Exception(message, new InvalidOperationException("inner cause")), "T029Test.Handle");
            DataTable rows = Seed.Query("SELECT error_message, error_exception FROM tb_system_exception WHERE function_name = 'T029Test.Handle' AND error_message = @p0", message);
            Assert.Single(rows.Rows);
            Assert.Contains("inner cause", (string)rows.Rows[0][1]);
            // Every exception log in the folder is read and joined before the search.
            string log = string.Join("", Directory.GetFiles(Seed.LogDir, "ExceptionLog_*.log").Select(File.ReadAllText));
            Assert.Contains("T029Test.Handle", log);
            Assert.Contains(message, log);
        }

        static IExceptionHandler ProjectException_PGSQL() => velvaNex.Base.ProjectBase.ProjectException.PGSQL.ExceptionHandler.GetInstance();

        [Fact]
        public void ScheduleAndShiftCalendar()
        {
            var schedule = ScheduleUtility.GetInstance();
            var day = new DateTime(2013, 3, 7, 8, 5, 9);
            // The TW mode counts years as the year minus 1911, so 2013 becomes 102, and the short
            // form does not pad month or day.
            Assert.Equal("102.3.7", schedule.GetDateTime(TimeMode.ShortData, CalendarMode.TW, day, ".", ":"));
            Assert.Equal("2013/03/07 08:05:09", schedule.GetDateTime(TimeMode.LongDataTime, CalendarMode.EN, day, "/", ":"));
            // Crews rotate every 24 days from 2003/06/19; hour 8 is shift M.
            Assert.Equal("M班B股", schedule.DefineShiftDept(ShiftDeptType.ShiftAndDept, new DateTime(2003, 6, 19, 8, 0, 0)));
            Assert.Equal("N班C股", schedule.DefineShiftDept(ShiftDeptType.ShiftAndDept, new DateTime(2003, 6, 19, 23, 0, 0)));
            // Given a date and a crew letter, GetShift returns that crew's shift, which agrees
            // with the M shift of crew B above.
            Assert.Equal("M", schedule.GetShift(new DateTime(2003, 6, 19), "B"));
            // The same date formatted by the database.
            Assert.Equal("102.03.07 08:05:09", Seed.Query("SELECT " + schedule.GetDateTimeCommand("d") + " FROM (SELECT @p0 AS d) t", day).Rows[0][0]);
        }

        [Fact]
        public void EVal_ComputesThroughTheScriptControl()
        {
            // The script engine's precedence applies: 3 ^ 2 = 9, then 3 * 9 = 27, 7 Mod 4 = 3, and
            // 27 - 3 = 24.
            Assert.Equal(24d, "(1 + 2) * 3 ^ 2 - 7 Mod 4".EVal());
            // Exponentiation binds before unary minus, so this is -(2 ^ 2).
            Assert.Equal(-4d, "-2 ^ 2".EVal());
            Assert.Equal(2.5d, "10 / 4".EVal());
            // A backslash is integer division, so 10 divided by 4 gives 2.
            Assert.Equal(2d, "10 \\ 4".EVal());
            // A formula the control cannot compute gives 0.
            Assert.Equal(0d, "1 / 0".EVal());
        }

        [Fact]
        public void GridBackColor_FromSystemConfig()
        {
            // The color comes from the SYS_GridBackColor row the fixture seeds as a
            // comma-separated RGB triple.
            Assert.Equal(Color.FromArgb(240, 248, 255).ToArgb(), DataGridViewUtility.GetInstance().GetGridViewCellStyle().BackColor.ToArgb());
        }

        [Fact]
        public void FileUtility_WritesIntoNewFoldersReadsAndRendersXls()
        {
            string path = Path.Combine(Seed.LogDir, "files", "a", "note.txt");
            // The folders below files don't exist yet, and WriteFile creates them. The text is
            // expected back with every line, the last one included, ending in the platform
            // newline.
            FileUtility.GetInstance().WriteFile(path, "line 1\nline 2");
            Assert.Equal("line 1" + Environment.NewLine + "line 2" + Environment.NewLine, FileUtility.GetInstance().ReadFile(path));
            // A folder that cannot be made (a file stands in its place) is reported, not passed over.
            Assert.Throws<IOException>(() => FileUtility.GetInstance().WriteFile(Path.Combine(path, "b", "note.txt"), "x"));

            var table = new DataTable();
            table.Columns.Add("LotNo");
            table.Columns.Add("Qty", typeof(int));
            table.Rows.Add("A001", 25);
            // The stream is an .xls workbook read back with HSSF. Row 0 holds the column names,
            // and the int 25 comes back as a string cell.
            using (MemoryStream xls = FileUtility.GetInstance().RenderDataTableToExcel(table))
            {
                var sheet = new HSSFWorkbook(xls).GetSheetAt(0);
                Assert.Equal("LotNo", sheet.GetRow(0).GetCell(0).StringCellValue);
                Assert.Equal("25", sheet.GetRow(1).GetCell(1).StringCellValue);
            }
        }

        [Fact]
        public void MenuUtility_TitleOfThePage()
        {
            // The page as a host would hand it over for /T029/OrderList.aspx (no web host here).
            // Mono switches the process to its web configuration when a Page is made: switch back.
            var configSystem = typeof(System.Configuration.ConfigurationManager).GetField("configSystem", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);
            object appConfig = configSystem.GetValue(null);
            var page = new System.Web.UI.Page();
            configSystem.SetValue(null, appConfig);
            // Sets the private request field so the page reports the seeded menu's URL path, and
            // GetPageTitle finds the title of the menu row with that url.
            typeof(System.Web.UI.Page).GetField("_request", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .SetValue(page, new System.Web.HttpRequest("OrderList.aspx", "http://127.0.0.1/T029/OrderList.aspx", ""));
            Assert.Equal("T029 Orders", MenuUtility.GetInstance().GetPageTitle(page));
        }

        [Fact]
        public void ErrorCodeUtility_LooksUpMessages()
        {
            // The code is matched regardless of case, and an unknown code gives an empty string.
            Assert.Equal("Lot not found", ErrorCodeUtility.GetInstance().GetErrorMessage("t029-e01"));
            Assert.Equal("", ErrorCodeUtility.GetInstance().GetErrorMessage("T029-NONE"));
        }

        [Fact]
        public void LogHandler_WritesProcessAndExceptionLogs()
        {
            // Deleted first, so each log type ends up with a single file to read.
            if (Directory.Exists(Seed.LogDir)) Directory.Delete(Seed.LogDir, true);
            LogHandler.GetInstance().HandleProcessLog("lot {0} moved", "A001");
            LogHandler.GetInstance().HandleExceptionLog("T029Test.Log", new Exception("log this"));
            Assert.Contains("lot A001 moved", File.ReadAllText(Directory.GetFiles(Seed.LogDir, "ProcessLog_*.log").Single()));
            Assert.Contains("log this", File.ReadAllText(Directory.GetFiles(Seed.LogDir, "ExceptionLog_*.log").Single()));
        }

        [Fact]
        public void SendMail_ReachesTheSmtpServer()
        {
            // A local test mail server drops .eml files into this folder. The unique recipient
            // picks out this test's message, which is deleted afterwards.
            string mailDir = Environment.GetEnvironmentVariable("MES_MAIL_DIR") ?? "/tmp/mes-mail";
            string to = "t029-" + Guid.NewGuid().ToString("N") + "@example.com";
            new MailWork { SmtpServer = "127.0.0.1", SmtpPort = 2525, MailFrom = "mes@example.com", MailTo = new[] { to }, Subject = "Lot A001", Message = "released" }.SendMail();
            string file = Directory.GetFiles(mailDir, "*.eml").Single(f => File.ReadAllText(f).Contains(to));
            try { Assert.Contains("mes@example.com", File.ReadAllText(file)); }
            finally { File.Delete(file); }
        }

        [Fact]
        public void FormWait_ShowsAndClosesOnlyAfterTheFlag()
        {
            using (var form = new FormWait())
            {
                form.WaitMessage = "Loading lots";
                form.Show();
                // Processes pending window messages so the form has loaded before its state is
                // checked.
                WinForms.Application.DoEvents();
                Assert.Equal(SwitchStatus.Open, form.IsShowDialog);
                Assert.Contains(AllControls(form), c => c is WinForms.Label && ((WinForms.Label)c).Image != null);
                Assert.Contains(AllControls(form), c => c.Text == "Loading lots" && c.Visible);

                // A Close before SetCloseFormFlag is refused and the form stays visible; after the
                // flag is set, Close works and the status becomes Close.
                form.Close();
                Assert.True(form.Visible);
                form.SetCloseFormFlag();
                form.Close();
                Assert.Equal(SwitchStatus.Close, form.IsShowDialog);
            }
        }

        /// <summary>
        /// Walks the control tree depth first, listing each parent before its children.
        /// </summary>
        static IEnumerable<WinForms.Control> AllControls(WinForms.Control parent) =>
            parent.Controls.Cast<WinForms.Control>().SelectMany(c => new[] { c }.Concat(AllControls(c)));

        /// <summary>
        /// Two rows of code and name, shared by both binding tests.
        /// </summary>
        static DataTable Lots()
        {
            var table = new DataTable();
            table.Columns.Add("code");
            table.Columns.Add("name");
            table.Rows.Add("A", "Lot A");
            table.Rows.Add("B", "Lot B");
            return table;
        }

        [Fact]
        public void WindowsDataBinding_BindsTableToComboBox()
        {
            using (var form = new WinForms.Form())
            {
                var combo = new WinForms.ComboBox();
                form.Controls.Add(combo);
                // Binds name as the display text and code as the value.
                velvaNex.Base.ProjectBase.Utility.Windows.DataBinding.GetInstance().BindComboBox(ref combo, Lots(), "name", "code");
                Assert.Equal(2, combo.Items.Count);
                combo.SelectedIndex = 1;
                Assert.Equal("B", combo.SelectedValue);
                Assert.Equal("Lot B", combo.Text);
                // A display column that the table lacks raises the library's null-reference
                // exception.
                Assert.Throws<ExceptionNullReference>(() => velvaNex.Base.ProjectBase.Utility.Windows.DataBinding.GetInstance().BindComboBox(ref combo, Lots(), "title", "code"));
            }
        }

        [Fact]
        public void WebDataBinding_BindsTableToDropDownList()
        {
            var list = new WebControls.DropDownList();
            velvaNex.Base.ProjectBase.Utility.Web.DataBinding.GetInstance().BindDropDownList(ref list, Lots(), "name", "code");
            // Items take name as Text and code as Value, in row order.
            Assert.Equal(new[] { "Lot A=A", "Lot B=B" }, list.Items.Cast<WebControls.ListItem>().Select(i => i.Text + "=" + i.Value).ToArray());
        }
    }
}
