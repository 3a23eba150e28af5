/*
 * Exercises the SPC calls on a QC item and chart key that are new for each test, since xUnit
 * builds a fresh instance for every test. The constructor seeds three limit rows for the chart,
 * and each test adds what it needs. Dispose deletes by chart key from every table the tests touch.
 * The tests cover loading an item's chart data, running the rule check on pipe-separated points
 * for three spec line types, and saving an image twice under one name.
 */
using System;
using System.Data;
using System.Linq;
using velvaNex.Base;
using Xunit;

namespace MESws.Tests
{
    /// <summary>wsSPC as 005's online control chart calls it (invokeSrv_DataSet), on its own QC item.</summary>
    [Collection("service")]
    public class wsSPCTests : IDisposable
    {
        readonly Service ws;
        /// <summary>
        /// The item key contains an apostrophe; the load test passes it through CInput before
        /// putting it in the request.
        /// </summary>
        readonly string item = Service.Key("TWS'QC"), chart = Service.Key("TWSF");
        /// <summary>
        /// A fixed start time, so the returned StartTime can be compared exactly and the rule check
        /// can address the seeded limits.
        /// </summary>
        static readonly DateTime start = new DateTime(2026, 2, 1, 0, 0, 0);

        public wsSPCTests(Service ws)
        {
            this.ws = ws;
            // Seeds three limit rows. SPCID 0 has spec limits 10.5/9.5 and control limits
            // 10.3/10/9.7. SPCID 1 has 10.14/10/9.86 and SPCID 2 has 0.5/0.24/0, neither with spec
            // limits. The expected results below show Trend points judged against row 0, Xbar
            // against row 1 and Graph against row 2.
            Service.Sql("Insert Into QCChartDetailLog (FactorSerial, StartTime, SPCID, US, LS, UCL, CL, LCL) Values " +
                        "($1, $2, 0, 10.5, 9.5, 10.3, 10, 9.7), ($1, $2, 1, NULL, NULL, 10.14, 10, 9.86), ($1, $2, 2, NULL, NULL, 0.5, 0.24, 0)",
                        chart, start);
        }

        public void Dispose()
        {
            // Tables a test never filled are cleaned too; a delete that matches nothing does
            // nothing.
            foreach (string t in new[] { "QCChartBasis", "QCChartFactor", "QCChartDetailLog", "SPCVarFactorOnLine", "SPCVarDetailOnLine" })
                Service.Sql("Delete From " + t + " Where FactorSerial = $1", chart);
            Service.Sql("Delete From SPCChartImage Where FileName = $1", chart + ".jpeg");
        }

        [Fact]
        public void LoadVarQCItemChartData_returns_the_four_tables_of_the_item_with_a_column_per_factor()
        {
            Service.Sql("Insert Into QCChartBasis (QCItemNo, FactorSerial, SampleSize) Values ($1, $2, 2)", item, chart);
            Service.Sql("Insert Into QCChartFactor (FactorSerial, FactorNo, FactorValue) Values ($1, 'MachineNo', 'M07')", chart);
            // S2 is inserted before S1 but created an hour later, so an expected first row of
            // S1/L1 shows the result is ordered, not kept in insert order.
            Service.Sql("Insert Into SPCVarFactorOnLine (FactorSerial, SPCSerial, QCItemNo, Creator, CreateDate, LotNo) Values " +
                        "($1, 'S2', $2, 'U', $3, 'L2'), ($1, 'S1', $2, 'U', $4, 'L1')", chart, item, start.AddHours(2), start.AddHours(1));
            // S1 holds 10.1 as serial 2 and 9.9 as serial 1, and S2 holds 10.2. The expected order
            // 9.9, 10.1, 10.2 follows sample and then serial number.
            Service.Sql("Insert Into SPCVarDetailOnLine (FactorSerial, SPCSerial, QCItemNo, SerialNo, TestValue, CreateDate) Values " +
                        "($1, 'S1', $2, 2, 10.1, $3), ($1, 'S1', $2, 1, 9.9, $3), ($1, 'S2', $2, 1, 10.2, $4)", chart, item, start.AddHours(1), start.AddHours(2));

            var ds = new DataSet();
            // Requests this item and chart with an empty multi-value Factor and OnlyOnLine set to
            // Y.
            string request = iMESComXML.CombineXMLRequest(iMESComXML.CombineXMLIdentity("TWS-PC", "TWSUSER", DateTime.Now.ToString()),
                iMESComXML.CombineXMLParameter("qcitemno", "QCItemNo", "String", iMESComXML.CInput(item), "") +
                iMESComXML.CombineXMLParameter("factorserial", "FactorSerial", "String", chart, "") +
                iMESComXML.CombineXMLParameterMultiValue("factor", "Factor", "String", "", "") +
                iMESComXML.CombineXMLParameter("onlyonline", "OnlyOnLine", "String", "Y", ""));
            Assert.True(iMESComXML.chkExecutionSuccess(Service.Xml(ws.Client().invokeSrv_DataSet("wsSPC.LoadVarQCItemChartData", request, ref ds))));

            Assert.Equal(2, ds.Tables["QCChartBasis"].Rows[0]["SampleSize"]);
            // SPCIDs are sorted before comparing, so only that all three limit rows came back is
            // checked.
            Assert.Equal(new object[] { 0, 1, 2 }, ds.Tables["QCChartDetailLog"].Select("", "SPCID").Select(r => r["SPCID"]));
            Assert.Equal(start, ds.Tables["QCChartDetailLog"].Rows[0]["StartTime"]);
            DataTable f = ds.Tables["SPCVarFactorOnLine"];
            // MachineNo is not a column of SPCVarFactorOnLine; it comes from the QCChartFactor
            // row, holding M07.
            Assert.Equal(new object[] { "S1", "L1", "M07" }, new[] { f.Rows[0]["SPCSerial"], f.Rows[0]["LotNo"], f.Rows[0]["MachineNo"] });
            // TestValue comes back as decimal, hence the m literals.
            Assert.Equal(new object[] { 9.9m, 10.1m, 10.2m }, ds.Tables["SPCVarDetailOnLine"].Rows.Cast<DataRow>().Select(r => r["TestValue"]));
        }

        /// <summary>
        /// Runs ExecuteQCChartRuleCheck for this chart with chart type 0, the fixed start time and
        /// sample size 5. Trend is a pipe-separated point list with a parallel TrendRealValue list,
        /// alongside Xbar and Graph values. The helper asserts success and returns the result
        /// tables.
        /// </summary>
        DataSet Check(int specLineType, string trend, string real, string xbar, string graph)
        {
            string p = iMESComXML.CombineXMLParameter("factorserial", "FactorSerial", "String", chart, "") +
                       iMESComXML.CombineXMLParameter("charttype", "ChartType", "String", "0", "") +
                       iMESComXML.CombineXMLParameter("starttime", "StartTime", "Date", start.ToString(), "") +
                       iMESComXML.CombineXMLParameter("speclinetype", "SpecLineType", "String", specLineType.ToString(), "") +
                       iMESComXML.CombineXMLParameter("samplesize", "SampleSize", "String", "5", "") +
                       iMESComXML.CombineXMLParameter("trend", "Trend", "String", trend, "") +
                       iMESComXML.CombineXMLParameter("trendrealvalue", "TrendRealValue", "String", real, "") +
                       iMESComXML.CombineXMLParameter("xbar", "Xbar", "String", xbar, "") +
                       iMESComXML.CombineXMLParameter("graph", "Graph", "String", graph, "");
            var ds = new DataSet();
            Assert.True(iMESComXML.chkExecutionSuccess(Service.Xml(ws.Client().invokeSrv_DataSet("wsSPC.ExecuteQCChartRuleCheck",
                iMESComXML.CombineXMLRequest(iMESComXML.CombineXMLIdentity("TWS-PC", "TWSUSER", DateTime.Now.ToString()), p), ref ds))));
            return ds;
        }

        /// <summary>
        /// Reads one column across all rows into an array for sequence comparison.
        /// </summary>
        static object[] Col(DataTable t, string c) => t.Rows.Cast<DataRow>().Select(r => r[c]).ToArray();

        [Fact]
        public void ExecuteQCChartRuleCheck_marks_each_point_beyond_the_limits_of_its_period()
        {
            // 10.6 exceeds both US 10.5 and UCL 10.3, giving result 1 with "US|UCL". 9.6 is under
            // LCL 9.7 but above LS 9.5, giving 4 with "LCL". 9.4 lies below both yet passes, with
            // its TrendRealValue of 0.
            DataSet ds = Check(0, "10|10.6|9.6|10.2|9.4", "1|1|1|1|0", "10|10.2", "0.2|0.7");

            DataTable trend = ds.Tables["TrendData"];
            Assert.Equal(new object[] { 0, 1, 4, 0, 0 }, Col(trend, "Result"));
            Assert.Equal(new object[] { "", "US|UCL", "LCL", "", "" }, Col(trend, "RuleViolate"));
            Assert.Equal(Col(trend, "RuleViolate"), Col(trend, "ViolationID"));
            Assert.Equal(new object[] { 10d, 10.6d, 9.6d, 10.2d, 9.4d }, Col(trend, "Value"));
            // Xbar 10.2 lies above UCL 10.14 of SPCID 1, giving 4; Graph 0.7 lies above UCL 0.5 of
            // SPCID 2.
            Assert.Equal(new object[] { 0, 4 }, Col(ds.Tables["XbarData"], "Result"));
            Assert.Equal(new object[] { "", "UCL" }, Col(ds.Tables["GraphData"], "RuleViolate"));

            // SpecLineType 1 draws, and so checks, only the upper spec limit.
            Assert.Equal(new object[] { 1, 4 }, Col(Check(1, "10.6|9.6", "1|1", "10", "0.2").Tables["TrendData"], "Result"));
            // With type 2 only the lower spec limit counts: 10.6 falls back to the control-limit
            // result 4, while 9.4 under LS 9.5 now gives 1.
            Assert.Equal(new object[] { 4, 1 }, Col(Check(2, "10.6|9.4", "1|1", "10", "0.2").Tables["TrendData"], "Result"));
        }

        [Fact]
        public void SaveImage_keeps_the_picture_under_its_file_name_replacing_an_earlier_one()
        {
            var c = ws.Client();
            // Both saves return true; the second, with different bytes, must replace the first row
            // rather than add one, which Assert.Single checks.
            Assert.Equal(true, c.invokeSrv("wsSPC.SaveImage", new object[] { chart + ".jpeg", new byte[] { 1, 2, 3 } }));
            Assert.Equal(true, c.invokeSrv("wsSPC.SaveImage", new object[] { chart + ".jpeg", new byte[] { 0xFF, 0xD8, 0xFF } }));

            DataTable t = Service.Rows("Select ImageData From SPCChartImage Where FileName = $1", chart + ".jpeg");
            Assert.Equal(new byte[] { 0xFF, 0xD8, 0xFF }, Assert.Single(t.Rows.Cast<DataRow>())[0]);
        }
    }
}
