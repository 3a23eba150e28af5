using System;
using System.Collections.Generic;
using System.Data;
using System.Xml;
using velvaNex.DataBase;

namespace MESws
{
    /// <summary>005's online control chart: a QC item's chart data, the rule check of new points, the chart image (SQL through 017).</summary>
    public class wsSPC : wsBase
    {
        /// <summary>
        /// The four tables of a QC item's chart: QCChartBasis, QCChartDetailLog (limit periods), SPCVarFactorOnLine
        /// (one row per subgroup, plus one column per factor of the chart, from QCChartFactor) and SPCVarDetailOnLine (readings).
        /// </summary>
        public string LoadVarQCItemChartData(string InXml, ref DataSet pDataSet)
        {
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                // 005 sends the item number through CInput, which doubles single quotes for SQL text.
                var item = new clsDbParameter("QCItemNo", Param(doc, "qcitemno", true).Replace("''", "'"));
                var chart = new clsDbParameter("FactorSerial", Param(doc, "factorserial", true));
                const string byItem = " Where QCItemNo = :QCItemNo And FactorSerial = :FactorSerial";
                var ds = new DataSet();
                if (Select(ds, "QCChartBasis", byItem, "", new[] { "QCItemNo", "FactorSerial", "SampleSize" }, item, chart).Rows.Count == 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]QCChartBasis. QCItemNo: " + item.Value + ", FactorSerial: " + chart.Value);
                Select(ds, "QCChartDetailLog", " Where FactorSerial = :FactorSerial", " Order By StartTime, SPCID",
                       new[] { "FactorSerial", "StartTime", "SPCID", "US", "LS", "UCL", "CL", "LCL" }, chart);
                DataTable subgroups = Select(ds, "SPCVarFactorOnLine", byItem, " Order By CreateDate, SPCSerial",
                       new[] { "FactorSerial", "SPCSerial", "QCItemNo", "Creator", "CreateDate", "LotNo", "ERFNo", "GSPCSerial" }, item, chart);
                foreach (DataRow f in Db.Query("Select FactorNo, FactorValue From QCChartFactor Where FactorSerial = :FactorSerial", chart).Rows)
                {
                    DataColumn c = subgroups.Columns.Add(f["FactorNo"].ToString(), typeof(string));
                    foreach (DataRow r in subgroups.Rows) r[c] = f["FactorValue"];
                }
                Select(ds, "SPCVarDetailOnLine", byItem, " Order By SPCSerial, SerialNo",
                       new[] { "FactorSerial", "SPCSerial", "QCItemNo", "SerialNo", "TestValue", "CreateDate", "ComponentNo" }, item, chart);
                pDataSet = ds;
                return Success(doc);
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        static DataTable Select(DataSet ds, string table, string where, string order, string[] columns, params clsDbParameter[] ps)
        {
            DataTable dt = Db.Query("Select " + string.Join(", ", columns) + " From " + table + where + order, ps);
            dt.TableName = table;
            for (int i = 0; i < columns.Length; i++) dt.Columns[i].ColumnName = columns[i];   // the names as the client writes them
            ds.Tables.Add(dt);
            return dt;
        }

        /// <summary>
        /// Checks the points of one limit period (factorserial + starttime) against the item's limits in QCChartDetailLog
        /// (SPCID 0 trend, 1 X-bar, 2/3/4 the R/S/MR graph of charttype 0/1/2). Per point: Result 1 (Hold) beyond a spec
        /// limit (US/LS, as speclinetype draws them), 4 (Alert) beyond a control limit (UCL/LCL) only, else 0; RuleViolate
        /// and ViolationID name the limits crossed, joined by "|"; Value is the point. Trend padding (trendrealvalue 0) is not checked.
        /// </summary>
        public string ExecuteQCChartRuleCheck(string InXml, ref DataSet pDataSet)
        {
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                int chartType = Convert.ToInt32(Param(doc, "charttype", true));
                int specLineType = Convert.ToInt32(Param(doc, "speclinetype", true));
                DataTable limits = Db.Query("Select SPCID, US, LS, UCL, CL, LCL From QCChartDetailLog Where FactorSerial = :FactorSerial And StartTime = :StartTime",
                    new clsDbParameter("FactorSerial", Param(doc, "factorserial", true)),
                    new clsDbParameter("StartTime", Convert.ToDateTime(Param(doc, "starttime", true))));
                var ds = new DataSet();
                ds.Tables.Add(Check("TrendData", Param(doc, "trend", true), Param(doc, "trendrealvalue"), Limit(limits, 0), specLineType));
                string xbar = Param(doc, "xbar"), graph = Param(doc, "graph");
                if (xbar != velvaNex.Base.iMESConst.defString) ds.Tables.Add(Check("XbarData", xbar, null, Limit(limits, 1), specLineType));
                if (graph != velvaNex.Base.iMESConst.defString) ds.Tables.Add(Check("GraphData", graph, null, Limit(limits, 2 + chartType), specLineType));
                pDataSet = ds;
                return Success(doc);
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        static DataRow Limit(DataTable limits, int spcid)
        {
            foreach (DataRow r in limits.Rows)
                if (Convert.ToInt32(r["SPCID"]) == spcid) return r;
            return null;
        }

        static DataTable Check(string name, string values, string real, DataRow limit, int specLineType)
        {
            var dt = new DataTable(name);
            dt.Columns.Add("Result", typeof(int));
            dt.Columns.Add("RuleViolate", typeof(string));
            dt.Columns.Add("Value", typeof(double));
            dt.Columns.Add("ViolationID", typeof(string));
            string[] v = values.Split('|');
            string[] isReal = real == null || real == velvaNex.Base.iMESConst.defString ? null : real.Split('|');
            for (int i = 0; i < v.Length; i++)
            {
                double x = Convert.ToDouble(v[i]);
                var crossed = new List<string>();
                bool spec = false;
                if (limit != null && (isReal == null || (i < isReal.Length && isReal[i] != "0")))
                {
                    if ((specLineType == 0 || specLineType == 1) && Above(x, limit["US"])) { crossed.Add("US"); spec = true; }
                    if ((specLineType == 0 || specLineType == 2) && Below(x, limit["LS"])) { crossed.Add("LS"); spec = true; }
                    if (Above(x, limit["UCL"])) crossed.Add("UCL");
                    if (Below(x, limit["LCL"])) crossed.Add("LCL");
                }
                string rules = string.Join("|", crossed);
                dt.Rows.Add(spec ? 1 : crossed.Count > 0 ? 4 : 0, rules, x, rules);
            }
            return dt;
        }

        static bool Above(double x, object limit) { return !(limit is DBNull) && x > Convert.ToDouble(limit); }
        static bool Below(double x, object limit) { return !(limit is DBNull) && x < Convert.ToDouble(limit); }

        /// <summary>The chart picture of 005's save: kept in SPCChartImage under its file name (a new save replaces it).</summary>
        public bool SaveImage(string FileName, byte[] Image)
        {
            var name = new clsDbParameter("FileName", FileName);
            Db.Execute(new[] { "Delete From SPCChartImage Where FileName = :FileName",
                               "Insert into SPCChartImage (FileName, ImageData, CreateDate) Values (:FileName, :ImageData, :CreateDate)" },
                       new[] { new List<clsDbParameter> { name },
                               new List<clsDbParameter> { name, new clsDbParameter("ImageData", Image), new clsDbParameter("CreateDate", DateTime.Now) } });
            return true;
        }
    }
}
