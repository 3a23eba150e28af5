/*
 * Serves the clients' system jobs: event log rows, numeric parameter reads and IssueState updates.
 * An IssueState change finds the form's table in tblSYSIssueStateForm and reads its schema with an
 * empty query. It then builds one UPDATE whose SET has IssueState plus any AddXml fields, and
 * whose WHERE has the condition rows that name a table column. Every value is a bind parameter
 * converted to its column's type. A condition that matches no column at all is refused, so the
 * statement cannot update every row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml;
using velvaNex.Base;
using velvaNex.DataBase;

namespace MESws
{
    /// <summary>System jobs of the clients: event log, grid parameters, IssueState change from the grid (SQL through 017).</summary>
    public class wsSYS : wsBase
    {
        /// <summary>010: writes one tblSYSEventLog row (description, key field/value, user and computer of the request).</summary>
        public string AddEventLog(string InXml)
        {
            // Declared outside the try so that Fail can still include the request. It stays null
            // if Load itself throws.
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                Db.Execute("Insert into tblSYSEventLog (UserId, ComputerName, RecordDate, KeyField, KeyValue, Description)" +
                           " Values (:UserId, :ComputerName, :RecordDate, :KeyField, :KeyValue, :Description)",
                    new clsDbParameter("UserId", iMESComXML.GetXMLCurUserNo(doc)),
                    new clsDbParameter("ComputerName", iMESComXML.GetXMLCurComputer(doc)),
                    new clsDbParameter("RecordDate", DateTime.Now),
                    new clsDbParameter("KeyField", Param(doc, "keyfield")),
                    new clsDbParameter("KeyValue", Param(doc, "keyvalue")),
                    new clsDbParameter("Description", Param(doc, "description", true)));
                return Success(doc);
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        /// <summary>015: a tblSYSParameter value as a number (0 when the parameter is not set).</summary>
        public int GetParameterValue_UltraGrid(string ParameterNo, string UserNo)
        {
            // Both sides are upper-cased, so the lookup ignores case. A null ParameterNo is sent
            // as "".
            object v = Db.Scalar("Select ParameterValue From tblSYSParameter Where Upper(ParameterNo) = :ParameterNo",
                                 new clsDbParameter("ParameterNo", (ParameterNo ?? "").ToUpper()));
            // No row gives null and an unset value gives DBNull, and both become 0. A value that
            // is not numeric throws out of this method, and Dispatch turns that into the fail
            // result.
            return v == null || v is DBNull ? 0 : Convert.ToInt32(v);
        }

        /// <summary>015's IssueState change: sets IssueState on the rows of the form's table that match the Condition (Key, Value) table.</summary>
        public string ExeChangeIssueState_UltraGrid(string FormName, int ToIssueState, string UserNo, string LanguageMode,
                                                    string ComputerName, object Reserved, ref DataTable pDataTable)
        {
            // A null AddXml means only IssueState is set.
            return ChangeIssueState(FormName, ToIssueState, null, pDataTable);
        }

        /// <summary>The same, also setting the fields of AddXml (&lt;additional&gt;&lt;field&gt;name, type, value...).</summary>
        public string ExeChangeIssueState_UltraGrid_AddXml(string FormName, int ToIssueState, string UserNo, string AddXml, string LanguageMode,
                                                           string ComputerName, object Reserved, ref DataTable pDataTable)
        {
            return ChangeIssueState(FormName, ToIssueState, AddXml, pDataTable);
        }

        static string ChangeIssueState(string FormName, int ToIssueState, string AddXml, DataTable condition)
        {
            try
            {
                // The table name comes from this lookup and is concatenated into the SQL below,
                // because a table name cannot be a bind parameter.
                object table = Db.Scalar("Select TableName From tblSYSIssueStateForm Where FormName = :FormName",
                                         new clsDbParameter("FormName", FormName));
                if (table == null || table is DBNull)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tblSYSIssueStateForm. FormName: " + FormName);
                string tableName = table.ToString();
                // "1 = 0" returns no rows but does return the column names and types. These are
                // used to check field names and to convert values.
                DataTable columns = Db.Query("Select * From " + tableName + " Where 1 = 0");

                // Parameter names take the current list size, so they stay unique. With two AddXml
                // fields and one condition, the names are IssueState, A1, A2 and C3.
                var ps = new List<clsDbParameter> { new clsDbParameter("IssueState", ToIssueState) };
                string set = "IssueState = :IssueState";
                if (!string.IsNullOrEmpty(AddXml))
                {
                    var add = new XmlDocument();
                    add.LoadXml(AddXml);
                    // A missing additional element gives a null reference. It is caught as a
                    // failure, and nothing is updated.
                    foreach (XmlNode f in add.GetElementsByTagName("additional")[0].SelectNodes("field"))
                    {
                        // An AddXml field that is not a column fails the whole call before any SQL
                        // runs.
                        DataColumn c = Column(columns, tableName, f.SelectSingleNode("name").InnerText);
                        string p = "A" + ps.Count;
                        set += ", " + c.ColumnName + " = :" + p;
                        ps.Add(new clsDbParameter(p, Convert.ChangeType(f.SelectSingleNode("value").InnerText, c.DataType)));
                    }
                }
                string where = "";
                foreach (DataRow r in condition.Rows)
                {
                    string key = r["Key"].ToString();
                    // DataColumnCollection.Contains ignores case, so the table's own ColumnName
                    // spelling is used in the SQL.
                    if (!columns.Columns.Contains(key)) continue;   // grid columns that are not in the table
                    DataColumn c = columns.Columns[key];
                    string v = r["Value"].ToString();
                    // A quoted literal such as 'O''Neil' becomes O'Neil. A lone "'" is shorter
                    // than 2 and is kept as it is.
                    if (v.Length >= 2 && v.StartsWith("'") && v.EndsWith("'")) v = v.Substring(1, v.Length - 2).Replace("''", "'");
                    string p = "C" + ps.Count;
                    where += (where == "" ? " Where " : " And ") + c.ColumnName + " = :" + p;
                    // The text is converted to the column type, for example "3" to Int32. A DBNull
                    // condition value arrives as "", which fails for numeric columns.
                    ps.Add(new clsDbParameter(p, Convert.ChangeType(v, c.DataType)));
                }
                // Without this, the update would have no WHERE and would change every row of the
                // table.
                if (where == "")
                    throw new iMESException.MESException("0000-200001", "Condition [%CAN NOT BE EMPTY%]. FormName: " + FormName);

                Db.Execute("Update " + tableName + " Set " + set + where, ps.ToArray());
                // No request document exists here, so the success result is built without one.
                return Success(null);
            }
            catch (Exception ex) { return Fail(ex); }
        }

        static DataColumn Column(DataTable columns, string tableName, string name)
        {
            if (!columns.Columns.Contains(name))
                throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]" + tableName + "." + name);
            return columns.Columns[name];
        }
    }
}
