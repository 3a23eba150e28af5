/*
 * Keeps die-level map states for wafers and substrates in step between packed blobs in
 * tbl_BReciveMTLBasis and per-die rows in tbl_BInklessMAPState and tbl_BSubStrateMAPState, and
 * checks and applies die-attach uploads. The Expand methods unpack a record's zipped CSV
 * MAPRelationContent, or its 8-byte-per-die MAPContent, into rows and queue INSERTs; the Archive
 * methods read the state rows, zip them as CSV into MAPRelationContent and queue a DELETE of those
 * rows. Write helpers only append parameterised statements to the caller's oSQLContent dictionary
 * and advance intSQLIndex; Exe_DieAttachInfo_UPD alone builds its own batch and executes it. An
 * upload is unzipped, parsed from its [Summary Data] and [Raw Data] sections and verified against
 * map contents and equipment material state by ExecuteDieAttachVerify or CheckDieAttachInfo, which
 * also fill in extra columns; Exe_DieAttachInfo_UPD takes a table with those same columns and
 * updates both state tables and the edited MAPContent blobs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using System.IO;
using iMESException;
using velvaNex.DataBase;
using velvaNex.Settings;
using velvaNex.Base;
using Microsoft.VisualBasic.FileIO;

namespace iMESStripMapHandler
{
    /// <summary>
    /// An instance holds only the database type and connection string read when it is built; every
    /// method creates its own tables, dictionaries and connections, so nothing from one call
    /// carries over to the next.
    /// </summary>
    public class clsStripMapHandler
    {
        readonly string strConnectionString;
        readonly string strDataBaseType;
        /// <summary>
        /// -999 serves as the "no mode given" marker for funCheckDieAttachInfo's DieAttachMode
        /// parameter, which makes each row's own DieAttachMode column decide, and the same value is
        /// passed through as an argument to every iMESSql call here.
        /// </summary>
        const int defInteger = -999;
        /// <summary>
        /// The public entry points let a MESException pass through unchanged and wrap any other
        /// exception in a MESException with this code and only the original message text.
        /// </summary>
        const string defErrCode = "0000-999999";

        /// <summary>
        /// Settings are read once in the constructor and stored in the two readonly fields above;
        /// later calls do not read settings again.
        /// </summary>
        private readonly AppSettings objSetting = new AppSettings();

        public clsStripMapHandler()
        {
            // The database type is fetched first because the connection-string lookup on the next
            // line is keyed by it.
            strDataBaseType = objSetting.GetDataBaseType();
            strConnectionString = objSetting.GetConnectionString(strDataBaseType);
        }

        /// <summary>
        /// Doubles every single quote so a value can be placed between '...' in the hand-built
        /// SELECT texts; for example O'Neil becomes O''Neil. A null input returns null rather than
        /// an empty string.
        /// </summary>
        private string funEscapeSQL(string strValue)
        {
            return strValue == null ? null : strValue.Replace("'", "''");
        }

        //此功能僅適用無墨點彈匣
        /// <summary>
        /// 歸檔置放於Wafer的無墨點彈匣的Mapping狀態，並刪除原有Mapping資料
        /// </summary>
        /// <param name="MaterialNo">Wafer.MaterialNo</param>
        /// <param name="MaterialLotNo">Wafer.MaterialLotNo</param>
        /// <param name="ComponentNo">Wafer.ComponentNo</param>
        /// <param name="oSQLContent"></param>
        /// <param name="intSQLIndex"></param>
        public void ArchiveInklessMAPState(string MaterialNo,
                                                  string MaterialLotNo,
                                                  string ComponentNo,
                                ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent,
                                ref uint intSQLIndex)
        {
            // The state rows are read from the database immediately, but the UPDATE and the DELETE
            // are only appended to oSQLContent; nothing is written until whoever owns that
            // dictionary executes it. The UPDATE is queued before the DELETE, at the lower index,
            // so the archive blob is built from rows that the same batch removes afterwards. When
            // no state rows exist, the method throws before anything is queued.
            try
            {
                // Turns every column of every state row for this lot and component into quoted CSV
                // text and zips it as a single entry; see funDataTableToCsv for the text layout.
                byte[] aryBinary = funGetCompressedMAPRelationByteArray_InklessWafer(MaterialLotNo, ComponentNo);
                // Stores the zip in MAPRelationContent of the one basis record matching all three
                // keys; ExpandInklessMAPState later prefers this blob over MAPContent.
                funUpdateMAPRelationContent(MaterialNo,
                                            MaterialLotNo,
                                            ComponentNo,
                                            aryBinary,
                                            ref intSQLIndex,
                                            ref oSQLContent);
                // Queued after the archive update so both land in the caller's batch in that
                // order.
                funDeleteInklessMAPState(MaterialLotNo,
                                         ComponentNo,
                                         ref intSQLIndex,
                                         ref oSQLContent);
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        /// <summary>
        /// 新增或更新Mapping狀態壓縮檔
        /// </summary>
        /// <param name="MaterialNo"></param>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <param name="MAPRelationContent"></param>
        /// <param name="intSQLIndex"></param>
        /// <param name="oSQLContent"></param>
        private void funUpdateMAPRelationContent(string MaterialNo,
                                                 string MaterialLotNo,
                                                 string ComponentNo,
                                                 byte[] MAPRelationContent,
                                             ref uint intSQLIndex,
                                             ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent)
        {
            try
            {
                // Maps each placeholder to the bind type the SQL helper must use; only
                // MAPRelationContent is bound as Blob, the three keys as Varchar.
                var dicSQLType = new Dictionary<string, string>()
                {
                    { "MaterialNo", "Varchar" },
                    { "MaterialLotNo", "Varchar" },
                    { "ComponentNo", "Varchar" },
                    { "MAPRelationContent", "Blob" }
                };
                // Each key has a one-element array, matching the row count of 1 passed below, so
                // this is a single-row binding.
                var dic_S = new Dictionary<string, string[]>
                {
                    { "MaterialNo", new string[]{ MaterialNo } },
                    { "MaterialLotNo", new string[]{ MaterialLotNo } },
                    { "ComponentNo", new string[]{ ComponentNo } },
                };
                // The blob goes in its own dictionary because the helper takes string, date and
                // binary values in separate positional arguments.
                var dic_B = new Dictionary<string, byte[][]>
                {
                    { "MAPRelationContent", new byte[][] { MAPRelationContent } }
                };
                // Matches on all three keys; if no basis record matches, the statement changes
                // nothing and raises no error here.
                string strSQL = "Update tbl_BReciveMTLBasis Set MAPRelationContent = :MAPRelationContent Where MaterialNo = :MaterialNo and MaterialLotNo = :MaterialLotNo And ComponentNo = :ComponentNo";
                // The positional nulls are the unused value slots; strings travel in dic_S and the
                // blob in the last argument.
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, 1, true, dicSQLType, defInteger, dic_S, null, null, null, dic_B);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 刪除無墨點彈匣MAP狀態
        /// </summary>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <param name="intSQLIndex"></param>
        /// <param name="oSQLContent"></param>
        private void funDeleteInklessMAPState(string MaterialLotNo,
                                              string ComponentNo,
                                          ref uint intSQLIndex,
                                          ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent)
        {
            try
            {
                // Only the two key columns are bound; the statement deletes every state row for
                // the lot and component pair, however many there are.
                var dicSQLType = new Dictionary<string, string>()
                {
                    { "MaterialLotNo", "Varchar" },
                    { "ComponentNo", "Varchar" }
                };
                var dic_S = new Dictionary<string, string[]>
                {
                    { "MaterialLotNo", new string[]{ MaterialLotNo } },
                    { "ComponentNo", new string[]{ ComponentNo } },
                };
                string strSQL = "Delete tbl_BInklessMAPState Where MaterialLotNo = :MaterialLotNo and ComponentNo = :ComponentNo";
                // The count argument here is -1 rather than a row count, unlike the UPDATE helpers
                // that pass 1 or a table's row count.
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, -1, true, dicSQLType, defInteger, dic_S, null, null, null, null);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 取得壓縮過之MAP狀態一維ByteArray
        /// </summary>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <returns></returns>
        private byte[] funGetCompressedMAPRelationByteArray_InklessWafer(string MaterialLotNo,
                                                                         string ComponentNo)
        {
            // Reads the wafer's current rows from tbl_BInklessMAPState; an empty result is treated
            // as an error so an archive never stores an empty CSV.
            try
            {
                DataTable dt = funLoadInklessMAPState(MaterialLotNo, ComponentNo);
                if (dt.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tbl_BInklessMAPState. MaterialLotNo:" + MaterialLotNo + ", ComponentNo:" + ComponentNo);
                // The CSV carries a header line of column names followed by one quoted line per
                // row.
                string strCSV = funDataTableToCsv(dt);
                var bl = new FileCompressor();
                // The string overload encodes with Encoding.Default and stores the bytes as a zip
                // entry named TEMP.csv; ConvertMAPRelationContentToDataTable decodes with the same
                // encoding, so both sides must run with the same default encoding.
                var compressedRecordContent = bl.Compress(strCSV);
                return compressedRecordContent;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 取得壓縮過之MAP狀態一維ByteArray
        /// </summary>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <returns></returns>
        private byte[] funGetCompressedMAPRelationByteArray_SubStrate(string MaterialLotNo,
                                                                         string ComponentNo)
        {
            try
            {
                // Same steps as the wafer version, but reads tbl_BSubStrateMAPState; used by
                // ArchiveSubStrateMAPState.
                DataTable dt = funLoadSubStrateMAPState(MaterialLotNo, ComponentNo);
                if (dt.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tbl_BSubStrateMAPState. MaterialLotNo:" + MaterialLotNo + ", ComponentNo:" + ComponentNo);
                string strCSV = funDataTableToCsv(dt);
                var bl = new FileCompressor();
                var compressedRecordContent = bl.Compress(strCSV);
                return compressedRecordContent;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 讀取MAP狀態
        /// </summary>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <returns></returns>
        private DataTable funLoadInklessMAPState(string MaterialLotNo,
                                                 string ComponentNo)
        {
            // Declared outside the try so the finally block can close whatever was opened,
            // including when the query itself throws.
            IDbConnection conn = null;
            try
            {
                conn = iMESSql.CreateConnection(strConnectionString);
                // Both values are escaped with funEscapeSQL and placed inside quoted literals.
                string strsql = string.Format("Select * From tbl_BInklessMAPState Where MaterialLotNo = '{0}' And ComponentNo = '{1}'",
                                              funEscapeSQL(MaterialLotNo),
                                              funEscapeSQL(ComponentNo));
                DataSet dsMAPState = new DataSet();
                iMESSql.ExecuteSQLQuery_Adapter(strsql, dsMAPState, "tbl_BInklessMAPState", conn, "", defInteger);
                // Returns the filled table even when it has zero rows; callers decide whether that
                // is an error.
                return dsMAPState.Tables[0];
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                iMESSql.CloseConnection(conn);
            }
        }

        /// <summary>
        /// 將DataTable轉換成csv格式之string
        /// </summary>
        /// <param name="dt"></param>
        /// <returns></returns>
        private string funDataTableToCsv(DataTable dt)
        {
            try
            {
                // Builds CSV text in memory; AppendLine ends each line with Environment.NewLine.
                var sb = new StringBuilder();
                // The header line lists the plain column names without quotes.
                var headers = dt.Columns.Cast<DataColumn>().Select(col => col.ColumnName).ToArray();
                sb.AppendLine(string.Join(",", headers));

                foreach (DataRow row in dt.Rows)
                {
                    // Every value is wrapped in double quotes with inner quotes doubled, and
                    // DBNull prints as an empty string. Example row 12, AB"C, DBNull becomes
                    // "12","AB""C","". Dates print with the current culture's ToString format, and
                    // Convert.ToDateTime in the insert helpers parses them back with the current
                    // culture.
                    var fields = row.ItemArray.Select(field => "\"" + field.ToString().Replace("\"", "\"\"") + "\"").ToArray();
                    sb.AppendLine(string.Join(",", fields));
                }
                string strCSV = sb.ToString();
                return strCSV;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 讀取Wafer之tbl_BReciveMTLBasis.MAPRelationContent，輸出tbl_BInklessMAPState
        /// </summary>
        /// <param name="MaterialNo">Wafer.MaterialNo</param>
        /// <param name="MaterialLotNo">Wafer.MaterialLotNo</param>
        /// <param name="ComponentNo">Wafer.ComponentNo</param>
        public void ExpandInklessMAPState(string MaterialNo, string MaterialLotNo, string ComponentNo, ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent, ref uint intSQLIndex)
        {
            try
            {
                // Loads the single basis record matching all three keys, or throws 0000-200003
                // when none exists.
                ReciveMTLBasis basis = funGetReciveMTLBasis(MaterialNo, MaterialLotNo, ComponentNo);
                // A present MAPRelationContent, the CSV archive written by ArchiveInklessMAPState,
                // wins; otherwise the binary MAPContent is decoded. When the record's category is
                // not Wafer the decoder returns an empty table with columns only, so an INSERT
                // with zero rows is queued.
                DataTable dtInklessMAPState = basis.MAPRelationContent != null ? basis.ConvertMAPRelationContentToDataTable() : basis.ConvertMAPContentToDtInkless();

                // The decoded path always adds ATTACHSTATUS, and a CSV archive holds it only if
                // the state table had it; it is removed so it never appears in the generated
                // INSERT column list.
                if (dtInklessMAPState.Columns.Contains("ATTACHSTATUS"))
                    dtInklessMAPState.Columns.Remove("ATTACHSTATUS");
                // Queues one array-bound INSERT holding every row of the table; nothing is
                // executed here.
                funAddInklessMAPState(dtInklessMAPState, ref intSQLIndex, ref oSQLContent);
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        /// <summary>
        /// 讀取Substrate與Wafer所屬的ComputNo
        /// </summary>
        /// <param name="ComponentNo"></param>
        /// <returns></returns>
        private DataTable funGetEQPMTLStateComp(string ComponentNo)
        {
            // Returns every row for the component, in any lot; funVerifySubstrate and
            // funVerifyWaferLot filter the result further by MaterialLotNo.
            IDbConnection conn = null;
            try
            {
                conn = iMESSql.CreateConnection(strConnectionString);
                StringBuilder strSQL = new StringBuilder();
                // The component value is escaped and quoted; AppendFormat receives no format
                // arguments here, so a brace in the value would make AppendFormat throw
                // FormatException.
                strSQL.AppendFormat(@"Select * From tblWIPEQPMTLState_Comp Where ComponentNo = '" + funEscapeSQL(ComponentNo) + @"'");
                string sql = strSQL.ToString();
                DataSet ds = new DataSet();
                iMESSql.ExecuteSQLQuery_Adapter(sql, ds, "tblWIPEQPMTLState_Comp", conn, "", defInteger);
                DataTable dtEQPMTLState = ds.Tables[0];
                return dtEQPMTLState;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                iMESSql.CloseConnection(conn);
            }
        }

        /// <summary>
        /// 讀取ReciveMTLBasis
        /// </summary>
        /// <param name="MaterialNo"></param>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <returns></returns>
        private ReciveMTLBasis funGetReciveMTLBasis(string MaterialNo, string MaterialLotNo, string ComponentNo)
        {
            IDbConnection conn = null;
            try
            {
                // Looks a basis record up by all three keys; used by the Expand and Show paths.
                conn = iMESSql.CreateConnection(strConnectionString);
                StringBuilder strSQL = new StringBuilder();
                strSQL.AppendFormat(@"Select * From tbl_BReciveMTLBasis Where ComponentNo = '{0}'", funEscapeSQL(ComponentNo));
                strSQL.AppendFormat(@" And MaterialNo = '{0}'", funEscapeSQL(MaterialNo));
                strSQL.AppendFormat(@" And MaterialLotNo = '{0}'", funEscapeSQL(MaterialLotNo));
                string sql = strSQL.ToString();
                DataSet ds = new DataSet();
                iMESSql.ExecuteSQLQuery_Adapter(sql, ds, "tbl_BReciveMTLBasis", conn, "", defInteger);
                DataTable dtReciveMTLBasis = ds.Tables[0];
                // No match raises 0000-200003 naming all three keys; with more than one match only
                // the first returned row is used.
                if (dtReciveMTLBasis.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tbl_BReciveMTLBasis. [%ComponentNo%]:" + ComponentNo + ", [%MaterialNo%]:" + MaterialNo + ", [%MaterialLotNo%]:" + MaterialLotNo);
                ReciveMTLBasis basis = new ReciveMTLBasis(dtReciveMTLBasis.Rows[0]);
                return basis;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                iMESSql.CloseConnection(conn);
            }
        }
        /// <summary>
        /// Looks the record up by ComponentNo alone; used wherever only a substrate id or wafer
        /// component string is known. If several records share the component, the first row the
        /// query returns is used.
        /// </summary>
        private ReciveMTLBasis funGetReciveMTLBasis(string ComponentNo)
        {
            IDbConnection conn = null;
            try
            {
                conn = iMESSql.CreateConnection(strConnectionString);
                StringBuilder strSQL = new StringBuilder();
                strSQL.AppendFormat(@"Select * From tbl_BReciveMTLBasis Where ComponentNo = '" + funEscapeSQL(ComponentNo) + @"'");
                string sql = strSQL.ToString();
                DataSet ds = new DataSet();
                iMESSql.ExecuteSQLQuery_Adapter(sql, ds, "tbl_BReciveMTLBasis", conn, "", defInteger);
                DataTable dtReciveMTLBasis = ds.Tables[0];
                if (dtReciveMTLBasis.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tbl_BReciveMTLBasis. [%ComponentNo%]:" + ComponentNo);
                ReciveMTLBasis basis = new ReciveMTLBasis(dtReciveMTLBasis.Rows[0]);
                return basis;
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                iMESSql.CloseConnection(conn);
            }
        }

        /// <summary>
        /// 將MAPState輸出到tbl_BInklessMAPState
        /// </summary>
        /// <param name="dtInklessMAPState"></param>
        /// <param name="intSQLIndex"></param>
        /// <param name="oSQLContent"></param>
        private void funAddInklessMAPState(DataTable dtInklessMAPState,
                                       ref uint intSQLIndex,
                                       ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent)
        {
            try
            {
                // Builds column-wise value arrays for array binding: each entry holds one value
                // per table row, in row order, so every array has length Rows.Count.
                Dictionary<string, string> dicSQLType = new Dictionary<string, string>();
                Dictionary<string, string[]> dic_S = new Dictionary<string, string[]>();
                Dictionary<string, DateTime[]> dic_D = new Dictionary<string, DateTime[]>();
                foreach (DataColumn dataColumn in dtInklessMAPState.Columns)
                {
                    List<string> ColumnContents = new List<string>();
                    List<DateTime> ColumnContents_DT = new List<DateTime>();
                    foreach (DataRow dataRow in dtInklessMAPState.Rows)
                    {
                        // Date columns are routed to the DateTime arrays; the continue statements
                        // skip to the next row, so the RESULT check below never runs for them.
                        switch (dataColumn.ColumnName)
                        {
                            case "ATTACHEVENTTIME":
                            case "REVISEDATE":
                                // An empty or DBNull date becomes DateTime.MinValue, since the
                                // date arrays cannot hold nulls.
                                if (string.IsNullOrEmpty(dataRow[dataColumn].ToString()))
                                {
                                    ColumnContents_DT.Add(DateTime.MinValue);
                                    continue;
                                }
                                ColumnContents_DT.Add(Convert.ToDateTime(dataRow[dataColumn]));
                                continue;
                            default:
                                break;
                        }
                        // Every other column is sent as text, numbers included.
                        string strColumnValue = dataRow[dataColumn].ToString();
                        // RESULT is read on every row of every non-date column, so each row must
                        // have a value that converts to int even though it only affects BINNO.
                        if (Convert.ToInt32(dataRow["RESULT"]) != 0)
                        {
                            // A row whose RESULT is not 0 is stored with BINNO "-1" whatever its
                            // bin was; for example RESULT "1" with BINNO "5" inserts BINNO "-1".
                            if (dataColumn.ColumnName == "BINNO")
                                strColumnValue = "-1";
                        }
                        ColumnContents.Add(strColumnValue);
                    }
                    // Registers each column exactly once, with its bind type and its finished
                    // array.
                    switch (dataColumn.ColumnName)
                    {
                        case "ATTACHEVENTTIME":
                        case "REVISEDATE":
                            dicSQLType.Add(dataColumn.ColumnName, "DateTime");
                            dic_D.Add(dataColumn.ColumnName, ColumnContents_DT.ToArray());
                            break;
                        default:
                            dicSQLType.Add(dataColumn.ColumnName, "Varchar");
                            dic_S.Add(dataColumn.ColumnName, ColumnContents.ToArray());
                            break;
                    }
                }
                // Builds the column list and a matching placeholder list from the table's own
                // columns. Example: columns MATERIALLOTNO, COMPONENTNO give INSERT INTO
                // tbl_BInklessMAPState (MATERIALLOTNO, COMPONENTNO) VALUES (:MATERIALLOTNO,
                // :COMPONENTNO).
                string strSQL = "INSERT INTO tbl_BInklessMAPState (";
                foreach (DataColumn dataColumn in dtInklessMAPState.Columns)
                    strSQL += dataColumn.ColumnName + ", ";

                // Strips the trailing ", " left by the loop; TrimEnd removes every trailing comma
                // or space, not only the last pair.
                strSQL = strSQL.TrimEnd(new char[] { ',', ' ' });
                strSQL += ") VALUES (";
                foreach (DataColumn dataColumn in dtInklessMAPState.Columns)
                {
                    strSQL += ":" + dataColumn.ColumnName;
                    strSQL += ", ";
                }

                strSQL = strSQL.TrimEnd(new char[] { ',', ' ' });
                strSQL += ")";
                // Uses the row count as the batch size, so one queued statement inserts every row;
                // strings go in dic_S and dates in dic_D.
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, dtInklessMAPState.Rows.Count, true, dicSQLType, defInteger, dic_S, null, null, dic_D, null);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 讀取Substrate之tbl_BReciveMTLBasis.MAPRelationContent，輸出tbl_BSubStrateMAPState
        /// </summary>
        /// <param name="MaterialNo">Substrate.MaterialNo</param>
        /// <param name="MaterialLotNo">Substrate.MaterialLotNo</param>
        /// <param name="ComponentNo">Substrate.ComponentNo</param>
        public void ExpandSubStrateMAPState(string MaterialNo,
                                            string MaterialLotNo,
                                            string ComponentNo,
                                            ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent,
                                            ref uint intSQLIndex)
        {
            try
            {
                // Loads the single basis record matching all three keys.
                ReciveMTLBasis basis = funGetReciveMTLBasis(MaterialNo, MaterialLotNo, ComponentNo);
                // Reads MAPContent through the property; it must be present even when the
                // MAPRelationContent path is taken below.
                if (basis.MAPContent == null)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%][%MAPContent%]");
                // A non-Substrate record decoded from MAPContent yields an empty table, so an
                // INSERT with zero rows is queued.
                DataTable dtSubStrateMAPState = basis.MAPRelationContent != null ? basis.ConvertMAPRelationContentToDataTable() : basis.ConvertMAPContentToDtSubstrate();
                funAddSubStrateMAPState(dtSubStrateMAPState, ref intSQLIndex, ref oSQLContent);
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        /// <summary>
        /// 將Substrate之MAPState輸出到tbl_BSubStrateMAPState
        /// </summary>
        /// <param name="dtSubStrateMAPState"></param>
        /// <param name="intSQLIndex"></param>
        /// <param name="oSQLContent"></param>
        private void funAddSubStrateMAPState(DataTable dtSubStrateMAPState,
                                         ref uint intSQLIndex,
                                         ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent)
        {
            try
            {
                Dictionary<string, string> dicSQLType = new Dictionary<string, string>();
                Dictionary<string, string[]> dic_S = new Dictionary<string, string[]>();
                Dictionary<string, DateTime[]> dic_D = new Dictionary<string, DateTime[]>();
                // Removed inside this helper, unlike the wafer path where the caller removes it.
                if (dtSubStrateMAPState.Columns.Contains("ATTACHSTATUS"))
                    dtSubStrateMAPState.Columns.Remove("ATTACHSTATUS");
                foreach (DataColumn dataColumn in dtSubStrateMAPState.Columns)
                {
                    // Only these two names are treated as dates; every other column is bound as
                    // Varchar text.
                    bool blnIsDate = dataColumn.ColumnName == "ATTACHEVENTTIME" || dataColumn.ColumnName == "REVISEDATE";
                    List<string> ColumnContents = new List<string>();
                    List<DateTime> ColumnContents_DT = new List<DateTime>();
                    foreach (DataRow dataRow in dtSubStrateMAPState.Rows)
                    {
                        // Date values that are empty become DateTime.MinValue, others go through
                        // Convert.ToDateTime; unlike the wafer insert, no BINNO rewriting happens
                        // here.
                        if (!blnIsDate)
                            ColumnContents.Add(dataRow[dataColumn].ToString());
                        else if (string.IsNullOrEmpty(dataRow[dataColumn].ToString()))
                            ColumnContents_DT.Add(DateTime.MinValue);
                        else
                            ColumnContents_DT.Add(Convert.ToDateTime(dataRow[dataColumn]));
                    }
                    if (blnIsDate)
                    {
                        dicSQLType.Add(dataColumn.ColumnName, "DateTime");
                        dic_D.Add(dataColumn.ColumnName, ColumnContents_DT.ToArray());
                    }
                    else
                    {
                        dicSQLType.Add(dataColumn.ColumnName, "Varchar");
                        dic_S.Add(dataColumn.ColumnName, ColumnContents.ToArray());
                    }
                }
                // Same column and placeholder construction as funAddInklessMAPState, against
                // tbl_BSubStrateMAPState.
                string strSQL = "INSERT INTO tbl_BSubStrateMAPState (";
                foreach (DataColumn dataColumn in dtSubStrateMAPState.Columns)
                    strSQL += dataColumn.ColumnName + ", ";

                strSQL = strSQL.TrimEnd(new char[] { ',', ' ' });
                strSQL += ") VALUES (";
                foreach (DataColumn dataColumn in dtSubStrateMAPState.Columns)
                {
                    strSQL += ":" + dataColumn.ColumnName;
                    strSQL += ", ";
                }

                strSQL = strSQL.TrimEnd(new char[] { ',', ' ' });
                strSQL += ")";
                // One statement bound over all rows of the table.
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, dtSubStrateMAPState.Rows.Count, true, dicSQLType, defInteger, dic_S, null, null, dic_D, null);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 歸檔置放於Substrate的無墨點彈匣的Mapping狀態，並刪除原有Mapping資料
        /// </summary>
        /// <param name="MaterialNo">Substrate.MaterialNo</param>
        /// <param name="MaterialLotNo">Substrate.MaterialLotNo</param>
        /// <param name="ComponentNo">Substrate.ComponentNo</param>
        /// <param name="oSQLContent"></param>
        /// <param name="intSQLIndex"></param>
        public void ArchiveSubStrateMAPState(string MaterialNo,
                                                 string MaterialLotNo,
                                                 string ComponentNo,
                                ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent,
                                ref uint intSQLIndex)
        {
            try
            {
                // Reads the substrate's state rows now and throws 0000-200003 when there are none,
                // before anything is queued.
                byte[] aryBinary = funGetCompressedMAPRelationByteArray_SubStrate(MaterialLotNo, ComponentNo);
                // Writes the zipped CSV into MAPRelationContent; ExpandSubStrateMAPState prefers
                // that blob over MAPContent when it is present.
                funUpdateReciveMTLBasis(MaterialNo,
                                            MaterialLotNo,
                                            ComponentNo,
                                            aryBinary,
                                            ref intSQLIndex,
                                            ref oSQLContent);
                // Queued after the archive update so the source rows are removed later in the same
                // batch.
                funDeleteSubStrateMAPState(MaterialLotNo,
                                         ComponentNo,
                                         ref intSQLIndex,
                                         ref oSQLContent);
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        //使用舊資料產生新資料 留小格
        private byte[] funGetCompressedMAPContentByteArray_SubStrate(string MaterialLotNo,
                                                                         string ComponentNo)
        {
            try
            {
                // Rebuilds binary map content from the state rows rather than a CSV archive, one
                // record per row via funDtSubStrateToByteArray.
                DataTable dt = funLoadSubStrateMAPState(MaterialLotNo, ComponentNo);
                if (dt.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tbl_BSubStrateMAPState. MaterialLotNo:" + MaterialLotNo + ", ComponentNo:" + ComponentNo);
                byte[] array = funDtSubStrateToByteArray(dt);
                var bl = new FileCompressor();
                // The byte overload stores the bytes as a zip entry named TEMP.txt.
                var compressedRecordContent = bl.Compress(array);
                return compressedRecordContent;
            }
            catch
            {
                throw;
            }
        }

        //使用舊資料產生新資料 留小格
        private byte[] funGetCompressedMAPContentByteArray_InklessWafer(string MaterialLotNo,
                                                                string ComponentNo)
        {
            try
            {
                // Wafer counterpart of the method above: loads tbl_BInklessMAPState rows, rejects
                // an empty result and zips the bytes built by funDtInklessToByteArray.
                DataTable dt = funLoadInklessMAPState(MaterialLotNo, ComponentNo);
                if (dt.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tbl_BInklessMAPState. MaterialLotNo:" + MaterialLotNo + ", ComponentNo:" + ComponentNo);
                byte[] array = funDtInklessToByteArray(dt);
                var bl = new FileCompressor();
                var compressedRecordContent = bl.Compress(array);
                return compressedRecordContent;
            }
            catch
            {
                throw;
            }
        }

        //依Table內容當場產生一個MAPRelationContent留小格
        private byte[] funDtInklessToByteArray(DataTable dtInklessMAPState)
        {
            try
            {
                // Concatenates one byte block per row, in row order, as produced by
                // modStripMap.GenerateWaferDieByteArray.
                List<byte> aryBinary = new List<byte>();
                foreach (DataRow drInklessMAPState in dtInklessMAPState.Rows)
                {
                    int CoordinateX = Convert.ToInt32(drInklessMAPState["COORDINATEX"]);//座標X
                    int CoordinateY = Convert.ToInt32(drInklessMAPState["COORDINATEY"]);//座標Y
                    // A DBNull BINNO becomes 0.
                    int BinNo = 0;
                    if (!DBNull.Value.Equals(drInklessMAPState["BINNO"]))
                        BinNo = Convert.ToInt32(drInklessMAPState["BINNO"]);
                    var Result = modStripMap.BinResult.Pass;
                    int intResult = Convert.ToInt32(drInklessMAPState["RESULT"]);
                    // Only the four codes 0, 1, -1 and -2 are accepted; any other RESULT throws
                    // 0000-200003 naming the value.
                    switch (intResult)
                    {
                        case 0: Result = modStripMap.BinResult.Pass; break;
                        case 1: Result = modStripMap.BinResult.Fail; break;
                        case -1: Result = modStripMap.BinResult.Dummy; break;
                        case -2: Result = modStripMap.BinResult.Marking; break;
                        default: throw new iMESException.MESException("0000-200003", "[%STATUS%][%NOT EXISTS%], tbl_BInklessMAPState.RESULT: " + intResult);
                    }
                    // A row counts as attached exactly when ATTACHLOTNO is not DBNull; an empty
                    // string still counts as Done.
                    var attachStatus = modStripMap.AttachStatus.NotYet;
                    if (!DBNull.Value.Equals(drInklessMAPState["ATTACHLOTNO"]))
                        attachStatus = modStripMap.AttachStatus.Done;
                    byte[] resultArray = modStripMap.GenerateWaferDieByteArray(CoordinateX, CoordinateY, BinNo, Result, attachStatus);
                    aryBinary.AddRange(resultArray);
                }
                return aryBinary.ToArray();
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 讀取SubStrate的Wafer MAP狀態
        /// </summary>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <returns></returns>
        private DataTable funLoadSubStrateMAPState(string MaterialLotNo,
                                                   string ComponentNo)
        {
            IDbConnection conn = null;
            try
            {
                // Reads every state row for the substrate's lot and component; callers check for
                // zero rows.
                conn = iMESSql.CreateConnection(strConnectionString);
                string strsql = string.Format("Select * From tbl_BSubStrateMAPState Where MaterialLotNo = '{0}' And ComponentNo = '{1}'",
                                              funEscapeSQL(MaterialLotNo),
                                              funEscapeSQL(ComponentNo));
                DataSet dsMAPState = new DataSet();
                // The table name given here is only the DataSet label; Tables[0] is returned
                // either way.
                iMESSql.ExecuteSQLQuery_Adapter(strsql, dsMAPState, "tbl_BInklessMAPState", conn, "", defInteger);
                return dsMAPState.Tables[0];
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                iMESSql.CloseConnection(conn);
            }
        }

        //依Table內容當場產生一個MAPContent留小格
        private byte[] funDtSubStrateToByteArray(DataTable dtSubStrateMAPState)
        {
            try
            {
                // Builds one byte block per row via modStripMap.GenerateSubstrateSubChipByteArray;
                // the attach status is always NotYet, whatever the row holds.
                List<byte> aryBinary = new List<byte>();
                foreach (DataRow drSubStrateMAPState in dtSubStrateMAPState.Rows)
                {
                    int CoordinateX = Convert.ToInt32(drSubStrateMAPState["COORDINATEX"]);//座標X
                    int CoordinateY = Convert.ToInt32(drSubStrateMAPState["COORDINATEY"]);//座標Y
                    int SubstrateSubIndex = Convert.ToInt32(drSubStrateMAPState["SUBSTRATESUBINDEX"]);
                    var Result = modStripMap.ChipStatus.Pass;
                    int intResult = Convert.ToInt32(drSubStrateMAPState["RESULT"]);
                    // Accepts only 0, 1 and 2; any other RESULT throws 0000-200003.
                    switch (intResult)
                    {
                        case 0: Result = modStripMap.ChipStatus.Pass; break;
                        case 1: Result = modStripMap.ChipStatus.Fail; break;
                        case 2: Result = modStripMap.ChipStatus.Empty; break;
                        default: throw new iMESException.MESException("0000-200003", "[%STATUS%][%NOT EXISTS%], tbl_BSubStrateMAPState.RESULT: " + intResult);
                    }
                    byte[] resultArray = modStripMap.GenerateSubstrateSubChipByteArray(CoordinateX, CoordinateY, SubstrateSubIndex, Result, modStripMap.AttachStatus.NotYet);
                    aryBinary.AddRange(resultArray);
                }
                return aryBinary.ToArray();
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 新增或更新Mapping狀態壓縮檔
        /// </summary>
        /// <param name="MaterialNo"></param>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <param name="MAPRelationContent"></param>
        /// <param name="intSQLIndex"></param>
        /// <param name="oSQLContent"></param>
        private void funUpdateReciveMTLBasis(string MaterialNo,
                                                 string MaterialLotNo,
                                                 string ComponentNo,
                                                 byte[] MAPRelationContent,
                                             ref uint intSQLIndex,
                                             ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent)
        {
            try
            {
                // Builds the same single-row UPDATE of MAPRelationContent as
                // funUpdateMAPRelationContent; used by the substrate archive path.
                var dicSQLType = new Dictionary<string, string>()
                {
                    { "MaterialNo", "Varchar" },
                    { "MaterialLotNo", "Varchar" },
                    { "ComponentNo", "Varchar" },
                    { "MAPRelationContent", "Blob" }
                };
                var dic_S = new Dictionary<string, string[]>
                {
                    { "MaterialNo", new string[]{ MaterialNo } },
                    { "MaterialLotNo", new string[]{ MaterialLotNo } },
                    { "ComponentNo", new string[]{ ComponentNo } },
                };
                var dic_B = new Dictionary<string, byte[][]>
                {
                    { "MAPRelationContent", new byte[][] { MAPRelationContent } }
                };
                // Matches on all three keys; with no matching record nothing is updated.
                string strSQL = "Update tbl_BReciveMTLBasis Set MAPRelationContent = :MAPRelationContent Where MaterialNo = :MaterialNo and MaterialLotNo = :MaterialLotNo And ComponentNo = :ComponentNo";
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, 1, true, dicSQLType, defInteger, dic_S, null, null, null, dic_B);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 刪除SubStrateMAP狀態
        /// </summary>
        /// <param name="MaterialLotNo"></param>
        /// <param name="ComponentNo"></param>
        /// <param name="intSQLIndex"></param>
        /// <param name="oSQLContent"></param>
        private void funDeleteSubStrateMAPState(string MaterialLotNo,
                                              string ComponentNo,
                                          ref uint intSQLIndex,
                                          ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent)
        {
            try
            {
                // Binds only the lot and component, so every state row of that substrate is
                // deleted.
                var dicSQLType = new Dictionary<string, string>()
                {
                    { "MaterialLotNo", "Varchar" },
                    { "ComponentNo", "Varchar" }
                };
                var dic_S = new Dictionary<string, string[]>
                {
                    { "MaterialLotNo", new string[]{ MaterialLotNo } },
                    { "ComponentNo", new string[]{ ComponentNo } },
                };
                string strSQL = "Delete tbl_BSubStrateMAPState Where MaterialLotNo = :MaterialLotNo and ComponentNo = :ComponentNo";
                // Passes -1 as the count argument, as the inkless delete does.
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, -1, true, dicSQLType, defInteger, dic_S, null, null, null, null);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 執行置片後挑1的對應關係
        /// </summary>
        /// <param name="LotNo"></param>
        /// <param name="LogGroupSerial"></param>
        /// <param name="EquipmentNo"></param>
        /// <param name="UserNo"></param>
        /// <param name="dtAttachRawData"></param>
        public void Exe_DieAttachInfo_UPD(string LotNo,
                                          string LogGroupSerial,
                                          string EquipmentNo,
                                          string UserNo,
                                          DataTable dtAttachRawData)
        {
            try
            {
                // Read once so every row updated in this call, in both state tables, gets the same
                // event time.
                DateTime EvevtTime = DateTime.Now;
                // This method owns its batch: it starts at index 0, queues all statements and
                // executes them together in one call.
                Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent = new Dictionary<uint, velvaNex.DataBase._SQLContent>();
                uint intSQLIndex = 0;
                // Queues the per-die state updates first, first-attach rows before second-attach
                // rows.
                funUpdateMAPState(LotNo, LogGroupSerial, EquipmentNo, UserNo, EvevtTime, dtAttachRawData, ref oSQLContent, ref intSQLIndex);
                // Then queues the rewritten MAPContent blobs of every substrate and wafer touched
                // by the rows.
                funUpdateReciveMTLBasisMAPContent(dtAttachRawData, ref intSQLIndex, ref oSQLContent);
                // The two trailing true flags are passed unchanged to the helper; the whole batch
                // runs here, and any failure surfaces through the catch blocks below.
                iMESSql.ExecuteSQLNoneQuery_ArrayBinding(strDataBaseType, strConnectionString, oSQLContent, true, true);
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        private void funUpdateReciveMTLBasisMAPContent(DataTable dtAttachRawData,
                                                      ref uint intSQLIndex,
                                                      ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent)
        {

            try
            {
                // Caches basis records across rows so several edits to the same substrate or wafer
                // accumulate on one decompressed buffer instead of each reloading the stored blob.
                List<ReciveMTLBasis> reciveMtlList = new List<ReciveMTLBasis>();
                foreach (DataRow drRow in dtAttachRawData.Rows)
                {
                    string strSubStrateId = drRow["SubStrateId"].ToString();
                    // Loads by ComponentNo only, through the cache; an unknown id throws
                    // 0000-200003.
                    ReciveMTLBasis basis = funFindReciveMTLBasis(strSubStrateId, reciveMtlList);
                    // SubstrateResult must already convert to int, either from the upload or as
                    // filled by funAddInformation during verification.
                    int intSubstrateSubIndex = Convert.ToInt32(drRow["SubstrateSubIndex"]);
                    int intRow = Convert.ToInt32(drRow["Row"]);
                    int intColumn = Convert.ToInt32(drRow["Column"]);
                    int intSubstrateResult = Convert.ToInt32(drRow["SubstrateResult"]);
                    // Arguments go in order sub-index, Y, X, so Row becomes CoordinateY and Column
                    // becomes CoordinateX. The edit does nothing when the record's category is not
                    // Substrate.
                    basis.EditSubstrateMAPContent(intSubstrateSubIndex, intRow, intColumn, intSubstrateResult);

                    string strWaferLot = drRow["WaferLot"].ToString();
                    string strWaferId = drRow["WaferId"].ToString();
                    // Rebuilds the wafer component string; for example WaferLot "LOTA" and WaferId
                    // "3" give "LOTA-03", while a WaferId of two or more characters is kept
                    // unchanged.
                    string strWaferComponent = strWaferLot + "-" + strWaferId.PadLeft(2, '0');
                    ReciveMTLBasis basis2 = funFindReciveMTLBasis(strWaferComponent, reciveMtlList);
                    int intWaferCoordinateX = Convert.ToInt32(drRow["WaferCoordinateX"]);
                    int intWaferCoordinateY = Convert.ToInt32(drRow["WaferCoordinateY"]);
                    // Marks the wafer die as attached; does nothing when the record's category is
                    // not Wafer.
                    basis2.EditInklessMAPContent(intWaferCoordinateX, intWaferCoordinateY);
                }
                // The four lists are filled in the same order so index i of each belongs to the
                // same basis record.
                List<string> lstMaterialNo = new List<string>();
                List<string> lstMaterialLotNo = new List<string>();
                List<string> lstComponentNo = new List<string>();
                List<byte[]> lstMAPContent = new List<byte[]>();

                foreach (ReciveMTLBasis reciveMtl in reciveMtlList)
                {
                    lstMaterialNo.Add(reciveMtl.MaterialNo);
                    lstMaterialLotNo.Add(reciveMtl.MaterialLotNo);
                    lstComponentNo.Add(reciveMtl.ComponentNo);
                    // The MAPContent getter returns a fresh zip of the edited bytes when the
                    // record was decompressed, otherwise the blob as loaded.
                    lstMAPContent.Add(reciveMtl.MAPContent);
                }
                var dic_S = new Dictionary<string, string[]>
                {
                    { "MATERIALNO", lstMaterialNo.ToArray() },
                    { "MATERIALLOTNO", lstMaterialLotNo.ToArray() },
                    { "COMPONENTNO", lstComponentNo.ToArray() }
                };
                var dic_B = new Dictionary<string, byte[][]>
                {
                    { "MAPCONTENT", lstMAPContent.ToArray() }
                };
                var dicSQLType = new Dictionary<string, string>
                {
                    { "MAPCONTENT", "Blob" },
                    { "MATERIALNO", "Varchar" },
                    { "MATERIALLOTNO", "Varchar" },
                    { "COMPONENTNO", "Varchar" }
                };
                string strSQL = "Update tbl_BReciveMTLBasis Set MAPContent = :MAPCONTENT Where MATERIALNO = :MATERIALNO And MATERIALLOTNO = :MATERIALLOTNO And COMPONENTNO = :COMPONENTNO";
                // One statement bound over every cached record, including records the edits left
                // unchanged because of their category.
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, reciveMtlList.Count, true, dicSQLType, defInteger, dic_S, null, null, null, dic_B);
            }
            catch
            {
                throw;
            }
        }

        private void funUpdateMAPState(string LotNo,
                                       string LogGroupSerial,
                                       string EquipmentNo,
                                       string UserNo,
                                       DateTime EvevtTime,
                                       DataTable dtAttachRawData,
                                    ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent,
                                    ref uint intSQLIndex)
        {
            try
            {
                // One factory is shared by all four calls; LoadAttachRawData clears its lists
                // before each load, so no mode's rows leak into another.
                ParameterFactory parameterFactory = new ParameterFactory(EquipmentNo, LotNo, LogGroupSerial, UserNo, EvevtTime);
                // The substrate and wafer updates for FirstAttach rows are queued before those for
                // SecondAttach rows; the helpers return without queuing when a mode has no rows.
                funUpdateSubstrateMAPState(DieAttachMode.FirstAttach, parameterFactory, dtAttachRawData, ref oSQLContent, ref intSQLIndex);
                funUpdateInklessMAPState(DieAttachMode.FirstAttach, parameterFactory, dtAttachRawData, ref oSQLContent, ref intSQLIndex);

                funUpdateSubstrateMAPState(DieAttachMode.SecondAttach, parameterFactory, dtAttachRawData, ref oSQLContent, ref intSQLIndex);
                funUpdateInklessMAPState(DieAttachMode.SecondAttach, parameterFactory, dtAttachRawData, ref oSQLContent, ref intSQLIndex);
            }
            catch
            {
                throw;
            }
        }

        private void funUpdateSubstrateMAPState(DieAttachMode dieAttachMode,
                                                ParameterFactory parameterFactory,
                                                DataTable dtAttachRawData,
                                            ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent,
                                            ref uint intSQLIndex)
        {
            try
            {
                // Keeps only the rows of the requested mode, 1 or 2, by the DieAttachMode column
                // added during parsing.
                DataView dv = new DataView(dtAttachRawData);
                dv.RowFilter = "DieAttachMode = " + (int)dieAttachMode;
                // Returns without queuing anything when no row has this mode.
                if (dv.Count <= 0)
                    return;
                DataTable dtAttachInfo = dv.ToTable();
                // Fills the factory's per-row lists from the filtered rows; the factory's arrays
                // and Rows.Count therefore have the same length.
                parameterFactory.LoadAttachRawData(dtAttachInfo);
                var dic_S = parameterFactory.GetSubstrateVarcharParameter();
                var dic_D = parameterFactory.GetDateTimeParameter();
                Dictionary<string, string> dicSQLType = funGetSubstrateParameterNames();
                // The SQL chooses which user and time columns to set from the mode, so the type
                // map above can stay the same for both modes.
                string strSQL = funGetUpdateSubstrateMAPStateSQLString(dieAttachMode);
                // One UPDATE bound over all rows of the mode; each row is matched by lot,
                // component, X, Y and sub-index.
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, dtAttachInfo.Rows.Count, true, dicSQLType, defInteger, dic_S, null, null, dic_D, null);
            }
            catch
            {
                throw;
            }
        }

        private Dictionary<string, string> funGetSubstrateParameterNames()
        {
            try
            {
                // The keys are exactly the placeholder names in
                // funGetUpdateSubstrateMAPStateSQLString and the keys built by
                // GetSubstrateVarcharParameter and GetDateTimeParameter; EVENTTIME is the one
                // DateTime, and numbers travel as Varchar text.
                var dicSQLType = new Dictionary<string, string>()
                {
                    { "RESULT", "Varchar" },
                    { "ATTACHEQUIPMENTNO", "Varchar" },
                    { "ATTACHLOTNO", "Varchar" },
                    { "ATTACHLOGGROUPSERIAL", "Varchar" },
                    { "FROMWAFERLOT", "Varchar" },
                    { "FROMWAFERID", "Varchar" },
                    { "FROMWAFERIDTEXT", "Varchar" },
                    { "FROMWAFERBINNO", "Varchar" },
                    { "FROMCOORDINATEX", "Varchar" },
                    { "FROMCOORDINATEY", "Varchar" },
                    { "USERNO", "Varchar" },
                    { "EVENTTIME", "DateTime" },
                    { "MATERIALLOTNO", "Varchar" },
                    { "COMPONENTNO", "Varchar" },
                    { "COORDINATEX", "Varchar" },
                    { "COORDINATEY", "Varchar" },
                    { "SUBSTRATESUBINDEX", "Varchar" }
                };
                return dicSQLType;
            }
            catch
            {
                throw;
            }
        }

        private Dictionary<string, string> funGetInklessParameterNames()
        {
            try
            {
                // Keys match the placeholders in funGetUpdateSInklessMAPStateSQLString and the
                // keys of GetInklessVarcharParameter plus EVENTTIME; no MATERIALLOTNO is bound for
                // the wafer table.
                var dicSQLType = new Dictionary<string, string>()
                {
                    { "ATTACHEQUIPMENTNO", "Varchar" },
                    { "ATTACHLOTNO", "Varchar" },
                    { "ATTACHLOGGROUPSERIAL", "Varchar" },
                    { "SUBSTRATEMATERIALLOTNO", "Varchar" },
                    { "SUBSTRATECOMPONENTNO", "Varchar" },
                    { "SUBSTRATECOORDINATEX", "Varchar" },
                    { "SUBSTRATECOORDINATEY", "Varchar" },
                    { "SUBSTRATESUBINDEX", "Varchar" },
                    { "USERNO", "Varchar" },
                    { "EVENTTIME", "DateTime" },
                    { "COMPONENTNO", "Varchar" },
                    { "COORDINATEX", "Varchar" },
                    { "COORDINATEY", "Varchar" }
                };
                return dicSQLType;
            }
            catch
            {
                throw;
            }
        }

        private string funGetUpdateSubstrateMAPStateSQLString(DieAttachMode dieAttachMode)
        {
            try
            {
                // Records, on each substrate cell, the attach equipment, lot and log group plus
                // the source wafer lot, id, id text, bin and coordinates.
                StringBuilder sbSQL = new StringBuilder();
                sbSQL.Append("Update tbl_BSubstrateMAPState Set ");
                sbSQL.Append("RESULT = :RESULT, ");
                sbSQL.Append("ATTACHEQUIPMENTNO = :ATTACHEQUIPMENTNO , ");
                sbSQL.Append("ATTACHLOTNO = :ATTACHLOTNO, ");
                sbSQL.Append("ATTACHLOGGROUPSERIAL = :ATTACHLOGGROUPSERIAL, ");
                sbSQL.Append("FROMWAFERLOT = :FROMWAFERLOT, ");
                sbSQL.Append("FROMWAFERID = :FROMWAFERID, ");
                sbSQL.Append("FROMWAFERIDTEXT = :FROMWAFERIDTEXT, ");
                sbSQL.Append("FROMWAFERBINNO = :FROMWAFERBINNO, ");
                sbSQL.Append("FROMCOORDINATEX = :FROMCOORDINATEX, ");
                sbSQL.Append("FROMCOORDINATEY = :FROMCOORDINATEY, ");
                // First attach writes ATTACHUSERNO and ATTACHEVENTTIME; second attach writes
                // REVISER and REVISEDATE. Both use the same :USERNO and :EVENTTIME placeholders.
                if (dieAttachMode == DieAttachMode.FirstAttach)
                {
                    sbSQL.Append("ATTACHUSERNO = :USERNO, ");
                    sbSQL.Append("ATTACHEVENTTIME = :EVENTTIME ");
                }
                else if (dieAttachMode == DieAttachMode.SecondAttach)
                {
                    sbSQL.Append("REVISER = :USERNO, ");
                    sbSQL.Append("REVISEDATE = :EVENTTIME ");
                }
                else { throw new iMESException.MESException("0000-200015", string.Format("[%STATE%][%IS WRONG%], DieAttachMode[%MUST BE%]1[%OR%]2, DieAttachMode: {0}", dieAttachMode)); }

                // A cell is identified by lot, component, X, Y and sub-index; a raw row with no
                // matching state row updates nothing.
                sbSQL.Append("Where MATERIALLOTNO = :MATERIALLOTNO And COMPONENTNO = :COMPONENTNO And ");
                sbSQL.Append("COORDINATEX = :COORDINATEX And COORDINATEY = :COORDINATEY And SUBSTRATESUBINDEX = :SUBSTRATESUBINDEX ");
                return sbSQL.ToString();
            }
            catch
            {
                throw;
            }
        }

        private void funUpdateInklessMAPState(DieAttachMode dieAttachMode,
                                              ParameterFactory parameterFactory,
                                              DataTable dtAttachRawData,
                                            ref Dictionary<uint, velvaNex.DataBase._SQLContent> oSQLContent,
                                            ref uint intSQLIndex)
        {
            try
            {
                // Same mode filtering as the substrate helper, applied to the same raw table.
                DataView dv = new DataView(dtAttachRawData);
                dv.RowFilter = "DieAttachMode = " + (int)dieAttachMode;
                if (dv.Count <= 0)
                    return;
                DataTable dtAttachInfo = dv.ToTable();
                parameterFactory.LoadAttachRawData(dtAttachInfo);
                // Uses the wafer-side arrays: COMPONENTNO is the wafer component string and the
                // SUBSTRATE* values record where the die was placed.
                var dic_S = parameterFactory.GetInklessVarcharParameter();
                var dic_D = parameterFactory.GetDateTimeParameter();
                Dictionary<string, string> dicSQLType = funGetInklessParameterNames();
                // Picks the user and time columns by mode, as for the substrate table.
                string strSQL = funGetUpdateSInklessMAPStateSQLString(dieAttachMode);
                iMESSql.funAddSQLContent_Parameter(oSQLContent, ref intSQLIndex, strSQL, dtAttachInfo.Rows.Count, true, dicSQLType, defInteger, dic_S, null, null, dic_D, null);
            }
            catch
            {
                throw;
            }
        }

        private string funGetUpdateSInklessMAPStateSQLString(DieAttachMode dieAttachMode)
        {
            try
            {
                StringBuilder sbSQL = new StringBuilder();
                // Writes, on each wafer die, the attach equipment, lot and log group plus the
                // target substrate lot, component, X, Y and sub-index.
                sbSQL.Append("Update tbl_BInklessMAPState Set ");

                sbSQL.Append("ATTACHEQUIPMENTNO = :ATTACHEQUIPMENTNO, ");
                sbSQL.Append("ATTACHLOTNO = :ATTACHLOTNO, ");
                sbSQL.Append("ATTACHLOGGROUPSERIAL = :ATTACHLOGGROUPSERIAL, ");
                sbSQL.Append("SUBSTRATEMATERIALLOTNO = :SUBSTRATEMATERIALLOTNO, ");
                sbSQL.Append("SUBSTRATECOMPONENTNO = :SUBSTRATECOMPONENTNO, ");
                sbSQL.Append("SUBSTRATECOORDINATEX = :SUBSTRATECOORDINATEX, ");
                sbSQL.Append("SUBSTRATECOORDINATEY = :SUBSTRATECOORDINATEY, ");
                sbSQL.Append("SUBSTRATESUBINDEX = :SUBSTRATESUBINDEX, ");
                // The mode decides between the ATTACHUSER/ATTACHEVENTTIME pair and the
                // REVISER/REVISEDATE pair, as in the substrate statement.
                if (dieAttachMode == DieAttachMode.FirstAttach)
                {
                    sbSQL.Append("ATTACHUSERNO = :USERNO, ");
                    sbSQL.Append("ATTACHEVENTTIME = :EVENTTIME ");
                }
                else if (dieAttachMode == DieAttachMode.SecondAttach)
                {
                    sbSQL.Append("REVISER = :USERNO, ");
                    sbSQL.Append("REVISEDATE = :EVENTTIME ");
                }
                else { throw new iMESException.MESException("0000-200015", string.Format("[%STATE%][%IS WRONG%], DieAttachMode[%MUST BE%]1[%OR%]2, DieAttachMode: {0}", dieAttachMode)); }
                // Wafer dies are matched by component and coordinates only, without MATERIALLOTNO.
                sbSQL.Append("Where COMPONENTNO = :COMPONENTNO And ");
                sbSQL.Append("COORDINATEX = :COORDINATEX And COORDINATEY = :COORDINATEY");
                return sbSQL.ToString();
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the cached record with this exact ComponentNo, or loads it by ComponentNo and
        /// adds it to the list; the list passed in is changed by this call.
        /// </summary>
        private ReciveMTLBasis funFindReciveMTLBasis(string ComponentNo,
                                                     List<ReciveMTLBasis> reciveMtlList)
        {
            try
            {
                ReciveMTLBasis basis = reciveMtlList.FirstOrDefault(item => item.ComponentNo == ComponentNo);
                if (basis == null)
                {
                    basis = funGetReciveMTLBasis(ComponentNo);
                    reciveMtlList.Add(basis);
                }
                return basis;
            }
            catch
            {
                throw;
            }
        }

        public string LoadSubStrateMAPStatejoinWaferBinNo(DataTable dtComponentNo)
        {
            IDbConnection conn = null;

            try
            {
                // A null or empty id table is rejected with 0000-200091 before a connection is
                // opened.
                if (dtComponentNo == null || dtComponentNo.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200091", "[%CAN NOT FOUND%][%SUBSTRATEID%]");
                conn = iMESSql.CreateConnection(strConnectionString);
                StringBuilder strSQL = new StringBuilder();
                // Joins every substrate cell to the wafer die whose SUBSTRATE* columns point at
                // it, keeping cells with no die, whose binNO comes back null.
                strSQL.Append("select A.*, B.binNO from tbl_BSubstrateMAPState A ");
                strSQL.Append("left join tbl_BInklessMAPState B ");
                strSQL.Append("     on a.materiallotno = b.substratemateriallotno and ");
                strSQL.Append("         a.componentno =b.substratecomponentno and ");
                strSQL.Append("         a.coordinatex = b.substratecoordinatex and ");
                strSQL.Append("         a.coordinatey = b.substratecoordinatey and ");
                strSQL.Append("         a.substratesubindex = b.substratesubindex ");
                strSQL.Append("     where ");

                // when Data is too much, it gets some error when load it
                List<DataTable> componentlist = dtComponentNo.AsEnumerable()
                    .Select((row, index) => new { Row = row, Index = index })
                    .GroupBy(x => x.Index / 1000)
                    .Select(g => g.Select(x => x.Row).CopyToDataTable())
                    .ToList();
                foreach (DataTable dt in componentlist)
                {
                    string compnonentnostr = "";
                    foreach (DataRow dr in dt.Rows)
                    {
                        string componentno = dr["ComponentNo"].ToString();
                        // Each id is escaped and quoted; a group of A and B builds " 'A',  'B', ".
                        compnonentnostr = compnonentnostr + " '" + funEscapeSQL(componentno) + "', ";
                    }
                    // Drops the final ", " so the list ends with the last quote.
                    compnonentnostr = compnonentnostr.Remove(compnonentnostr.Length - 2);
                    // Each group becomes " a.componentno in (...) or ", so groups are joined by
                    // OR.
                    compnonentnostr = " a.componentno in (" + compnonentnostr + ") or ";
                    strSQL.Append(compnonentnostr);
                }

                string sql = strSQL.ToString();

                // Removes the "or " left after the last group, leaving the closing parenthesis and
                // a space.
                sql = sql.Remove(sql.Length - 3);

                DataSet ds = new DataSet();
                iMESSql.ExecuteSQLQuery_Adapter(sql, ds, "tbl_BSubstrateMAPState", conn, "", defInteger);
                // Returns the DataSet schema and XML, wrapped by iMESComXML.CombineXMLReturnValue,
                // instead of the table object.
                string strOutputParameters = iMESComXML.CombineXMLReturnValue("loadsubstratemapstatejoinwaferbinno", "LoadSubStrateMAPStatejoinWaferBinNo", "DataSet", iMESComXML.FormatXMLSchema(ds.GetXmlSchema()), ds.GetXml(), "");
                return strOutputParameters;
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
            finally
            {
                iMESSql.CloseConnection(conn);
            }
        }

        /// <summary>
        /// Runs the whole upload check: unzip, parse, compare header values and summary counts,
        /// verify each row against the maps, then return the parsed rows with the extra columns
        /// filled.
        /// </summary>
        public DataTable ExecuteDieAttachVerify(string LotNo,
                                                string EquipmentNo,
                                                int DieAttachMode,
                                                DataSet dsDieAttachInfo,
                                                int SecondAttach)
        {
            try
            {
                // Takes the zipped file from the first row of the first table's FileContent
                // column.
                string strCSV = funUnZipDieAttachStream(dsDieAttachInfo);
                // The given DieAttachMode is stamped on every row and used for every row's checks.
                DataTable dtAttachRawData = funValdationDieAttachInfo(LotNo, EquipmentNo, DieAttachMode, strCSV, SecondAttach);
                return dtAttachRawData;
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        /// <summary>
        /// Rechecks a table already parsed from an upload; passing -999 makes each row's own
        /// DieAttachMode column decide its checks, so mixed-mode tables can be verified. The same
        /// table instance is changed in place and returned.
        /// </summary>
        public DataTable CheckDieAttachInfo(DataTable dtAttachInfo, int SecondAttach)
        {
            try
            {
                funCheckDieAttachInfo(dtAttachInfo, defInteger, SecondAttach);
                return dtAttachInfo;
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        private string funUnZipDieAttachStream(DataSet dsDieAttachInfo)
        {
            try
            {
                // An empty DataSet, a table with no rows and a missing FileContent column are each
                // rejected before decompressing.
                if (dsDieAttachInfo.Tables.Count <= 0)
                    throw new iMESException.MESException("0000-200002", "dsDieAttachInfo [%FORMAT ERROR%]");
                DataTable dtAttachInfo = dsDieAttachInfo.Tables[0];
                if (dtAttachInfo.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200002", "dsDieAttachInfo [%FORMAT ERROR%]");
                if (!dtAttachInfo.Columns.Contains("FileContent"))
                    throw new iMESException.MESException("0000-200002", "[%CAN NOT FOUND%]dsDieAttachInfo[%FIELD%]FileContent");
                // Only the first row is read; the cast expects the column to hold a byte array.
                byte[] aryBinary = (byte[])dtAttachInfo.Rows[0]["FileContent"];
                var bl = new FileCompressor();
                // Keeps only the first entry of the zip; an archive without entries throws
                // FileNotFoundException.
                aryBinary = bl.Decompress(aryBinary);
                // Decodes with Encoding.Default, so the uploaded file must use the server's
                // default encoding.
                string strCSV = System.Text.Encoding.Default.GetString(aryBinary);
                return strCSV;
            }
            catch
            {
                throw;
            }
        }

        private DataTable funValdationDieAttachInfo(string LotNo,
                                                    string EquipmentNo,
                                                    int DieAttachMode,
                                                    string strCSV,
                                                    int SecondAttach)
        {
            try
            {
                // The LotNo and EquipmentNo values found in the file must equal the arguments
                // exactly, or 0000-203065 is thrown.
                funCheckKeyWord("LotNo", LotNo, strCSV);
                funCheckKeyWord("EquipmentNo", EquipmentNo, strCSV);
                // Parses the [Raw Data] block into string columns plus the five added columns.
                DataTable dtAttachInfo = funCreateDtAttachInfo(strCSV);
                // Overwrites the default 1 with the caller's mode so the later checks and the mode
                // filtering in Exe_DieAttachInfo_UPD see it.
                foreach (DataRow drRow in dtAttachInfo.Rows) drRow["DieAttachMode"] = DieAttachMode;
                // Cross-checks the [Summary Data] block against the raw rows before any database
                // lookups run.
                funCheckSummaryData(strCSV, dtAttachInfo);
                funCheckDieAttachInfo(dtAttachInfo, DieAttachMode, SecondAttach);
                return dtAttachInfo;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// 查詢Inkless與Component的狀態進行檢查，有誤則回傳訊息
        /// </summary>
        /// <param name="DieAttachMode">1 = 一次置片, 2 = 二次修正</param>
        /// <param name="dtAttachInfo"></param>
        private void funCheckDieAttachInfo(DataTable dtAttachInfo, int DieAttachMode = defInteger, int SecondAttach = 0)
        {
            try
            {
                // Works substrate by substrate: each distinct SubStrateId's basis, state rows, map
                // and equipment material rows are loaded once and shared by all its rows.
                string[] arySubStrateIds = funGetSubStrateIdsArray(dtAttachInfo);
                // After every row has been verified and filled, the whole table is checked for two
                // rows that use the same wafer die; the first failing check anywhere throws and
                // stops the rest.
                foreach (string SubStrateId in arySubStrateIds)
                {
                    //檢查Substrate
                    AttachSubstrate attachSubstrate = funLoadAttachSubstrate(SubStrateId);
                    // Distinct WaferLot and WaferID pairs used on this substrate; each wafer's map
                    // is loaded once per substrate.
                    DataTable dtAttachWafer = funGetDtWafers(SubStrateId, dtAttachInfo);
                    foreach (DataRow drAttachWafer in dtAttachWafer.Rows)
                    {
                        // DataTable column lookups fall back to a case-insensitive match, so
                        // WaferId here reaches the same column as WaferID.
                        string WaferLot = drAttachWafer["WaferLot"].ToString();
                        string WaferId = drAttachWafer["WaferId"].ToString();

                        //檢查Inkless
                        AttachWafer attachInkless = funLoadAttachWafer(WaferLot, WaferId);
                        //檢查這個Wafer裡面所有Detail
                        foreach (DataRow drAttachInfo in dtAttachInfo.Rows)
                        {
                            // Scans all rows and keeps those with exactly this substrate, wafer
                            // lot and wafer id, compared as strings.
                            if (drAttachInfo["SubStrateId"].ToString() != SubStrateId || drAttachInfo["WaferLot"].ToString() != WaferLot || drAttachInfo["WaferId"].ToString() != WaferId)
                                continue;
                            // Verification runs before funAddInformation for each row, so the fill
                            // step can count on the matching map cells found during verification.
                            funVerifyDieAttachInfo(attachSubstrate,
                                                   attachInkless,
                                                   drAttachInfo,
                                                   DieAttachMode,
                                                   SecondAttach);
                            //附加資訊
                            funAddInformation(drAttachInfo,
                                              attachSubstrate.SubstrateBasis.MaterialLotNo,
                                              attachInkless.InklessBasis.WaferIdText,
                                              attachSubstrate.dtSubStrateMAPContent,
                                              attachInkless.dtInklessMAPContent);
                        }
                    }
                }
                //檢查重複的
                funVerifyIfThereAreDuplicates(dtAttachInfo);
            }
            catch
            {
                throw;
            }
        }

        private void funAddInformation(DataRow drAttachInfo,
                                       string SubstrateMaterialLotNo,
                                       string WaferIdText,
                                       DataTable dtSubStrateMAPContent,
                                       DataTable dtInklessMAPContent)
        {
            try
            {
                // Only empty values are filled; values already present in the upload are kept.
                if (string.IsNullOrEmpty(drAttachInfo["SubstrateMaterialLotNo"].ToString()))
                    drAttachInfo["SubstrateMaterialLotNo"] = SubstrateMaterialLotNo;
                if (string.IsNullOrEmpty(drAttachInfo["WaferIdText"].ToString()))
                    drAttachInfo["WaferIdText"] = WaferIdText;
                // Looks up the substrate map cell by Column as COORDINATEX, Row as COORDINATEY and
                // sub-index. The map stores numbers in string columns, so matching is textual: "5"
                // matches and "05" does not.
                if (string.IsNullOrEmpty(drAttachInfo["SubstrateResult"].ToString()))
                {
                    DataRow drSubStrateMAPContent = dtSubStrateMAPContent.AsEnumerable().FirstOrDefault(r => r.Field<string>("COORDINATEX") == drAttachInfo["Column"].ToString()
                                                                                                          && r.Field<string>("COORDINATEY") == drAttachInfo["Row"].ToString()
                                                                                                          && r.Field<string>("SUBSTRATESUBINDEX") == drAttachInfo["SubstrateSubIndex"].ToString());
                    // The cell's decoded result byte is copied into SubstrateResult;
                    // funUpdateReciveMTLBasisMAPContent later converts it back to int.
                    drAttachInfo["SubstrateResult"] = drSubStrateMAPContent["Result"];
                }
                if (string.IsNullOrEmpty(drAttachInfo["BinNo"].ToString()))
                {
                    // Finds the wafer die by WaferCoordinateX and WaferCoordinateY, again compared
                    // as text.
                    DataRow drInklessMAPContent = dtInklessMAPContent.AsEnumerable().FirstOrDefault(r => r.Field<string>("COORDINATEX") == drAttachInfo["WaferCoordinateX"].ToString()
                                                                                                      && r.Field<string>("COORDINATEY") == drAttachInfo["WaferCoordinateY"].ToString());
                    // Copies the die's BINNO, which reaches the substrate table as FROMWAFERBINNO.
                    drAttachInfo["BinNo"] = drInklessMAPContent["BinNo"];
                }
            }
            catch
            {
                throw;
            }
        }

        private void funCheckKeyWord(string strKeyWord,
                                     string strValue,
                                     string strCSV)
        {
            try
            {
                // Reads the value from the first line containing the keyword; a missing keyword
                // throws 0000-200001 from the helper.
                string strFileValue = funGetKeyWordValue(strKeyWord, strCSV);
                if (strFileValue != strValue)
                    throw new iMESException.MESException("0000-203065", "[%IMPORT%][%" + strKeyWord + "%]:" + strValue + ", [%IMPORT LOTNO ERROR%]");
            }
            catch
            {
                throw;
            }
        }

        private string funGetKeyWordValue(string strKeyWord, string strCSV)
        {
            try
            {
                //檢查批號
                using (System.IO.StringReader srReader = new System.IO.StringReader(strCSV))
                {
                    // Scans line by line and stops at the first line containing the keyword
                    // anywhere, so an earlier line that merely contains the word wins.
                    while (srReader.Peek() > -1)
                    {
                        string strReadline = srReader.ReadLine();
                        //有找到才回傳批號
                        if (strReadline.Contains(strKeyWord))
                            return funParseLine(strReadline, strKeyWord);
                    }
                }
                // Reached only when no line contains the keyword.
                throw new iMESException.MESException("0000-200001", strKeyWord);
            }
            catch
            {
                throw;
            }
        }

        private void funCheckSummaryData(string strCSV, DataTable dtAttachInfo)
        {
            try
            {
                // Converted with Convert.ToInt16, so the header count must fit in a 16-bit integer
                // or the conversion throws.
                int SummarySubstrateQty = Convert.ToInt16(funGetKeyWordValue("SubstrateQty", strCSV));
                DataTable dtSummaryData = funCreateDtSummaryData(strCSV);
                if (dtSummaryData.Rows.Count <= 0)
                    throw new iMESException.MESException("0000-200015", "[%Summary Data%] [%COLUMN%] [%ISEMPTY%]");
                DataView dv = new DataView(dtSummaryData);
                // Counts distinct SubStrateId values among the summary rows; for example summary
                // rows for S1, S1, S2 give 2, which must equal SubstrateQty.
                int SummarySubstrateCount = dv.ToTable(true, new string[] { "SubStrateId" }).Rows.Count;
                if (SummarySubstrateQty != SummarySubstrateCount)
                    throw new iMESException.MESException("0000-200060", string.Format("[%SubstrateQty%]:{0}[%MUST BE EQUAL TO%][%Summary Data%][%Qty%]:{1}", SummarySubstrateQty, SummarySubstrateCount));

                foreach (DataRow drSummaryData in dtSummaryData.Rows)
                {
                    string SubStrateId = drSummaryData["SubStrateId"].ToString();
                    string SubstrateSubIndex = drSummaryData["SubstrateSubIndex"].ToString();
                    // For each summary line, AttachQty must equal the number of raw rows with the
                    // same SubStrateId and SubstrateSubIndex, compared as strings; summary S1, 1,
                    // 3 needs exactly three raw rows with S1 and 1.
                    int SummaryAttachQty = Convert.ToInt32(drSummaryData["AttachQty"]);
                    int RawDataAttachQty = dtAttachInfo.AsEnumerable().Count(rawRow => rawRow.Field<string>("SubStrateId") == SubStrateId && rawRow.Field<string>("SubstrateSubIndex") == SubstrateSubIndex);
                    if (SummaryAttachQty != RawDataAttachQty)
                        throw new iMESException.MESException("0000-200060", string.Format("[%AttachQty%]:{0}[%MUST BE EQUAL TO%][%Raw Data%][%QTY%]:{1}. ", SummaryAttachQty, RawDataAttachQty) + "[%SubStrateId%]:" + SubStrateId + ", [%SubstrateSubIndex%]:" + SubstrateSubIndex);
                }
            }
            catch
            {
                throw;
            }
        }

        private DataTable funCreateDtSummaryData(string strCSV)
        {
            try
            {
                // Builds a table from the lines after a "[Summary Data]" marker; it stays empty
                // when the marker is missing, which the caller rejects.
                DataTable dtAttachInfo = new DataTable("SummaryData");
                using (System.IO.StringReader srReader = new System.IO.StringReader(strCSV))
                {
                    while (srReader.Peek() > -1)
                    {
                        string strReadline = srReader.ReadLine();
                        if (!strReadline.Contains("[Summary Data]"))
                            continue;
                        // The line right after the marker is the header.
                        strReadline = srReader.ReadLine();
                        string[] aryColumnName = strReadline.Split(',');   //進入點
                        // Header cells become string columns until the first empty cell, so
                        // trailing commas on the header line are ignored.
                        for (int intIndex = 0; intIndex <= aryColumnName.Length - 1; intIndex++)
                        {
                            if (string.IsNullOrEmpty(aryColumnName[intIndex]))
                            {
                                break;
                            }
                            dtAttachInfo.Columns.Add(aryColumnName[intIndex], Type.GetType("System.String"));
                        }
                        strReadline = srReader.ReadLine();
                        // Reads data lines until an empty line, the end of the text, a line
                        // containing "[Raw Data]" or a line holding only commas and spaces.
                        while (!string.IsNullOrEmpty(strReadline) && !strReadline.Contains("[Raw Data]"))
                        {
                            if (string.IsNullOrWhiteSpace(strReadline.Replace(',', ' ')))
                            {
                                break;
                            }
                            aryColumnName = strReadline.Split(',');
                            DataRow drRow = dtAttachInfo.NewRow();
                            // Only as many cells as there are header columns are copied, so extra
                            // trailing cells are dropped; a line with fewer cells than columns
                            // throws IndexOutOfRangeException.
                            for (int intIndex = 0; intIndex <= dtAttachInfo.Columns.Count - 1; intIndex++)
                                drRow[intIndex] = aryColumnName[intIndex];
                            dtAttachInfo.Rows.Add(drRow);
                            strReadline = srReader.ReadLine();
                        }
                    }
                }
                return dtAttachInfo;
            }
            catch
            {
                throw;
            }
        }

        private DataTable funCreateDtAttachInfo(string strCSV)
        {
            try
            {
                // Builds the raw-row table from the lines after a "[Raw Data]" marker; without the
                // marker only the five added columns exist and there are no rows.
                DataTable dtAttachInfo = new DataTable("AttachInfo");
                using (System.IO.StringReader srReader = new System.IO.StringReader(strCSV))
                {
                    while (srReader.Peek() > -1)
                    {
                        string strReadline = srReader.ReadLine();
                        if (!strReadline.Contains("[Raw Data]"))
                            continue;
                        strReadline = srReader.ReadLine();
                        string[] aryColumnName = strReadline.Split(',');   //進入點
                        for (int intIndex = 0; intIndex <= aryColumnName.Length - 1; intIndex++)
                        {
                            // Unlike the summary header, any empty cell in this header, including
                            // one left by a trailing comma, is rejected with 0000-200015.
                            if (string.IsNullOrEmpty(aryColumnName[intIndex]))
                                throw new iMESException.MESException("0000-200015", "[%Raw Data%] [%FIELDNAME%] [%ISEMPTY%]");
                            dtAttachInfo.Columns.Add(aryColumnName[intIndex], Type.GetType("System.String"));
                        }
                        strReadline = srReader.ReadLine();
                        // Rows continue until an empty line or the end of the text; ReadLine
                        // returning null at the end also stops the loop.
                        while (!string.IsNullOrEmpty(strReadline))
                        {
                            aryColumnName = strReadline.Split(',');
                            DataRow drRow = dtAttachInfo.NewRow();
                            // Cells are copied by position; a line with more cells than header
                            // columns throws, and a shorter line leaves the remaining columns
                            // DBNull.
                            for (int intIndex = 0; intIndex <= aryColumnName.Length - 1; intIndex++)
                            {
                                if (aryColumnName[intIndex] is null)
                                    break;
                                drRow[intIndex] = aryColumnName[intIndex];
                            }
                            dtAttachInfo.Rows.Add(drRow);
                            strReadline = srReader.ReadLine();
                        }
                    }
                }
                // DieAttachMode defaults to 1 for every raw row; a verify sets it to its own mode.
                // The four added columns start empty and are filled in later by funAddInformation.
                DataColumn colDieAttachMode = new DataColumn("DieAttachMode") { DefaultValue = 1 };
                dtAttachInfo.Columns.Add(colDieAttachMode);
                // The raw header must not already contain any of the five added names, or
                // Columns.Add throws DuplicateNameException.
                dtAttachInfo.Columns.Add("SubstrateResult");
                dtAttachInfo.Columns.Add("SubstrateMaterialLotNo");
                dtAttachInfo.Columns.Add("BinNo");
                dtAttachInfo.Columns.Add("WaferIdText");
                return dtAttachInfo;
            }
            catch
            {
                throw;
            }
        }

        private string funParseLine(string strLine, string strColumnName)
        {
            try
            {
                // Takes the text before the first comma, then the trimmed text after its first
                // colon; "LotNo: ABC,,," gives "ABC". Without a colon the whole first cell is
                // returned untrimmed.
                string[] arrValue = strLine.Split(',');
                string strValue = arrValue[0];
                // An empty first cell, as on a line starting with a comma, is rejected with
                // 0000-200015 naming the keyword.
                if (strValue is null || string.IsNullOrEmpty(strValue))
                    throw new iMESException.MESException("0000-200015", "[%" + strColumnName + "%] [%COLUMN%] [%ISEMPTY%]");
                int IsEmpty = strValue.IndexOf(":");
                strValue = IsEmpty >= 0 ? strValue.Substring(IsEmpty + 1).Trim() : strValue;
                return strValue;
            }
            catch
            {
                throw;
            }
        }

        //將資料拆為SubStrateIds
        private string[] funGetSubStrateIdsArray(DataTable dtAttachInfo)
        {
            try
            {
                // Distinct SubStrateId values in first-seen order; the checks in
                // funCheckDieAttachInfo walk substrates in this order.
                DataTable dt = dtAttachInfo.DefaultView.ToTable(true, new string[] { "SubStrateId" });
                DataRow[] drSubStrateIds = dt.Select();
                string[] arySubStrateIds = new string[drSubStrateIds.Length];
                for (int intIndex = 0; intIndex < drSubStrateIds.Length; intIndex++)
                {
                    arySubStrateIds[intIndex] = drSubStrateIds[intIndex]["SubStrateId"].ToString();
                }
                return arySubStrateIds;
            }
            catch
            {
                throw;
            }
        }

        //將SubStrateId中的Wafer批號拆解
        private DataTable funGetDtWafers(string SubStrateId, DataTable dtAttachInfo)
        {
            try
            {
                DataView dv = new DataView(dtAttachInfo);
                // The id is placed in a quoted filter literal unescaped, and ToTable(true, ...)
                // keeps distinct WaferLot and WaferID pairs.
                dv.RowFilter = "SubStrateId = '" + SubStrateId + "'";
                DataTable dtWafer = dv.ToTable(true, new string[] { "WaferLot", "WaferID" });
                return dtWafer;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Gathers everything the checks need for one substrate: its basis, state rows, decoded map
        /// and equipment material rows.
        /// </summary>
        private AttachSubstrate funLoadAttachSubstrate(string SubStrateId)
        {
            try
            {
                AttachSubstrate attachSubstrate;
                attachSubstrate = new AttachSubstrate();
                // Looks the substrate up by component only, then reuses the record's lot number
                // for the state-table query.
                attachSubstrate.SubstrateBasis = funGetReciveMTLBasis(SubStrateId);
                string strSubstrateMaterialLotNo = attachSubstrate.SubstrateBasis.MaterialLotNo;
                attachSubstrate.dtSubStrateMAPState = funLoadSubStrateMAPState(strSubstrateMaterialLotNo, SubStrateId);
                // Decodes MAPContent; this also fills the record's decompressed buffer, so its
                // MAPContent getter returns a fresh zip from then on.
                attachSubstrate.dtSubStrateMAPContent = attachSubstrate.SubstrateBasis.ConvertMAPContentToDtSubstrate();
                attachSubstrate.dtWIPEQPMTLState_Comp = funGetEQPMTLStateComp(SubStrateId);
                return attachSubstrate;
            }
            catch
            {
                throw;
            }
        }

        private AttachWafer funLoadAttachWafer(string WaferLot, string WaferId)
        {
            try
            {
                AttachWafer attachInkless;
                attachInkless = new AttachWafer();
                // Wafer basis records are keyed by the "lot-NN" component string built from the
                // raw row.
                string strWaferComponent = WaferLot + "-" + WaferId.PadLeft(2, '0');
                ReciveMTLBasis basis = funGetReciveMTLBasis(strWaferComponent);
                attachInkless.InklessBasis = basis;
                // A record whose category is not Wafer yields an empty map table, so
                // funVerifyWaferLot rejects every row of that wafer.
                attachInkless.dtInklessMAPContent = basis.ConvertMAPContentToDtInkless();
                attachInkless.dtWIPEQPMTLState_Comp = funGetEQPMTLStateComp(strWaferComponent);
                return attachInkless;
            }
            catch
            {
                throw;
            }
        }

        private void funVerifyDieAttachInfo(AttachSubstrate attachSubstrate,
                                            AttachWafer attachInkless,
                                            DataRow drAttachInfo,
                                            int intDieAttachMode,
                                            int SecondAttach)
        {
            try
            {
                //檢查Substrate
                if (SecondAttach != 1)
                    funVerifySubstrate(attachSubstrate.dtWIPEQPMTLState_Comp,
                                            attachSubstrate.SubstrateBasis.MaterialLotNo,
                                            attachSubstrate.SubstrateBasis.ComponentNo);
                //檢查Column
                string strColumn = drAttachInfo["Column"].ToString();
                // Column and Row must parse as integers of 0 or more before they are used in map
                // lookups.
                funVerifyIfItIsAPositiveInteger("Column", strColumn);

                //檢查Row
                string strRow = drAttachInfo["Row"].ToString();
                funVerifyIfItIsAPositiveInteger("Row", strRow);

                //檢查SubStrateId
                string strSubstrateSubIndex = drAttachInfo["SubstrateSubIndex"].ToString();
                string strSubStrateId = drAttachInfo["SubstrateId"].ToString();

                //因Blue Tape需Mapping作業1，故傳入更正值
                if (intDieAttachMode == defInteger)
                    intDieAttachMode = Convert.ToInt32(drAttachInfo["DieAttachMode"]);
                // Checks that the substrate cell exists and is in the right attach state for the
                // mode.
                funVerifyColumnRow(attachSubstrate.dtSubStrateMAPContent,
                                                strColumn,
                                                strRow,
                                                strSubStrateId,
                                                strSubstrateSubIndex,
                                                intDieAttachMode);
                // The sub-index must be between 1 and the substrate record's SubstrateSubIndex.
                funVerifySubstrateSubIndex(attachSubstrate.SubstrateBasis, strSubstrateSubIndex);

                //檢查Wafer
                string strWaferLot = drAttachInfo["WaferLot"].ToString();
                string strWafer = drAttachInfo["WaferID"].ToString();
                // The wafer must appear in its decoded map and be loaded on the equipment.
                funVerifyWaferLot(attachInkless.dtInklessMAPContent,
                                            attachInkless.dtWIPEQPMTLState_Comp,
                                            strWaferLot,
                                            strWafer);
                //檢查WaferCoordinateXY
                string strWaferCoordinateX = drAttachInfo["WaferCoordinateX"].ToString(); ;
                string strWaferCoordinateY = drAttachInfo["WaferCoordinateY"].ToString(); ;
                // The die must exist and be good, the substrate cell must have a state row, and a
                // die already attached elsewhere is refused.
                funVerifyWaferCoordinateXY(attachInkless.dtInklessMAPContent,
                                                strWaferLot,
                                                strWafer,
                                                strWaferCoordinateX,
                                                strWaferCoordinateY,
                                                attachSubstrate.dtSubStrateMAPState,
                                                strColumn,
                                                strRow,
                                                strSubStrateId,
                                                strSubstrateSubIndex);
            }
            catch
            {
                throw;
            }
        }

        private void funVerifyColumnRow(DataTable dtSubStrateMAPContent,
                                                string Column,
                                                string Row,
                                                string SubStrateId,
                                                string SubstrateSubIndex,
                                                int DieAttachMode)
        {
            try
            {
                //檢查SubStrateMAPContent是否不存在
                DataRow[] drSubStrateMAPContent_Column = dtSubStrateMAPContent.Select("ComponentNo = '" + SubStrateId + "' And CoordinateY = '" + Row + "' And CoordinateX = '" + Column + "' And SubstrateSubIndex = '" + SubstrateSubIndex + "'");
                if (drSubStrateMAPContent_Column.Length == 0)
                    throw new iMESException.MESException("0000-203065", "[%SubStrateId%]: " + SubStrateId + ", [%SubstrateSubIndex%]: " + SubstrateSubIndex + ", Row: " + Row + ", Column: " + Column + ", [%Coordinate is not exist%]!!");

                // For a first attach the cell may not have result 2, the value
                // funDtSubStrateToByteArray maps to ChipStatus.Empty, and may not already be
                // attached (status 1).
                if (DieAttachMode == 1)
                {
                    if (Convert.ToInt32(drSubStrateMAPContent_Column[0]["Result"]) == 2) //強制刪除，點膠良率降低
                        throw new iMESException.MESException("0000-203065", "[%SubStrateId%]: " + SubStrateId + ", [%SubstrateSubIndex%]: " + SubstrateSubIndex + ", Row: " + Row + ", Column: " + Column + ", [%STATUS MUST Not BE DUMMY%]!!");
                    if (Convert.ToInt32(drSubStrateMAPContent_Column[0]["AttachStatus"]) == 1)
                        throw new iMESException.MESException("0000-203065", "[%SubStrateId%]: " + SubStrateId + ", [%SubstrateSubIndex%]: " + SubstrateSubIndex + ", Row: " + Row + ", Column: " + Column + ", [%ATTACH IS EXIST%]!!");
                }
                else if (DieAttachMode == 2)
                {
                    if (Convert.ToInt32(drSubStrateMAPContent_Column[0]["AttachStatus"]) != 1)
                        throw new iMESException.MESException("0000-203065", "[%SubStrateId%]: " + SubStrateId + ", [%SubstrateSubIndex%]: " + SubstrateSubIndex + ", Row: " + Row + ", Column: " + Column + ", [%ATTACH IS NOT EXIST%]!!");
                }
                else { throw new iMESException.MESException("0000-200015", "DieAttachMode:" + DieAttachMode); }
            }
            catch
            {
                throw;
            }
        }

        private void funVerifySubstrate(DataTable dtWIPEQPMTLState_Comp,
                                                string MaterialLotNo,
                                                string SubstrateId)
        {
            try
            {
                //檢查Substrate是否早已存在設備內
                DataRow[] drMTLState_tempSubstrate = dtWIPEQPMTLState_Comp.Select("MaterialLotNo = '" + MaterialLotNo + "' And ComponentNo = '" + SubstrateId + "'");
                if (drMTLState_tempSubstrate.Length == 0)
                    throw new iMESException.MESException("0000-203065", "[%SUBSTRATE%][%MUST BE LOADED ONTO THE MACHINE THROUGH EQUIPMENT%]. [%SubstrateId%]: " + SubstrateId);
            }
            catch
            {
                throw;
            }
        }

        private void funVerifyIfItIsAPositiveInteger(string Key, string Value)
        {
            try
            {
                // Accepts any integer of 0 or more: "0" passes, "-1" and "abc" throw 0000-200015.
                if (!int.TryParse(Value, out int n))
                    throw new iMESException.MESException("0000-200015", "[%" + Key + "%][%IS NOT INTEGER%]. [%Value%]:" + Value);
                if (n < 0)
                    throw new iMESException.MESException("0000-200015", "[%" + Key + "%][%MUST BE GREATER THAN OR EQUAL TO%]0. [%Value%]:" + Value);
            }
            catch
            {
                throw;
            }
        }

        private void funVerifyIfItIsAPositiveIntegerGreaterThan0(string Key, string Value)
        {
            //這裡包含funVerifyIfItIsAPositiveInteger所做的檢查
            try
            {
                // Stricter than funVerifyIfItIsAPositiveInteger: "0" is rejected, "1" passes.
                if (!int.TryParse(Value, out int n))
                    throw new iMESException.MESException("0000-200015", Key + ":" + Value + " [%IS NOT INTEGER%]");
                if (n <= 0)
                    throw new iMESException.MESException("0000-200015", Key + ":" + Value + " [%MUST BE GREATER THAN%]0");
            }
            catch
            {
                throw;
            }
        }

        private void funVerifySubstrateSubIndex(ReciveMTLBasis substrateBasis, string SubstrateSubIndex)
        {
            //這裡包含funVerifyIfItIsAPositiveIntegerGreaterThan0所做的檢查
            try
            {
                funVerifyIfItIsAPositiveIntegerGreaterThan0("SubstrateSubIndex", SubstrateSubIndex);
                // The upper bound is the substrate record's SubstrateSubIndex; with 4 there, "4"
                // passes and "5" throws. A record with DBNull stores 0, so every value fails.
                if (Convert.ToInt32(SubstrateSubIndex) > substrateBasis.SubstrateSubIndex)
                    throw new iMESException.MESException("0000-200015", "[%SUBSTRATESUBINDEX MUST BE LESS THAN SUBSTRATESUBINDEX IN RECIVEMTL%]");
            }
            catch
            {
                throw;
            }
        }

        private void funVerifyWaferLot(DataTable dtInklessMAPContent,
                                       DataTable dtWIPEQPMTLState_Comp,
                                       string WaferLot,
                                       string WaferID)
        {
            try
            {
                //檢查Wafer需存在
                string strWaferComponent = WaferLot + "-" + WaferID.PadLeft(2, '0');
                // The decoded map carries the record's MaterialLotNo and ComponentNo on every row,
                // so this only fails when the upload's WaferLot differs from the record's lot or
                // the map is empty.
                DataRow[] drinklessMAPContent = dtInklessMAPContent.Select("MaterialLotNo = '" + WaferLot + "' And ComponentNo = '" + strWaferComponent + "'");
                if (drinklessMAPContent.Length == 0)
                    throw new iMESException.MESException("0000-200015", "[%WAFER IS NOT EXIST%]. [%WaferLot%]: " + WaferLot + ", [%P_WAFERID%]: " + WaferID + ", ");
                //檢查Wafer是否存在設備內
                drinklessMAPContent = dtWIPEQPMTLState_Comp.Select("MaterialLotNo = '" + WaferLot + "' And ComponentNo = '" + strWaferComponent + "'");
                if (drinklessMAPContent.Length == 0)
                    throw new iMESException.MESException("0000-203065", "[%WAFER MUST BE LOADED ONTO THE MACHINE THROUGH EQUIPMENT%]. [%WaferLot%]: " + WaferLot + ", [%P_WAFERID%]: " + WaferID);
            }
            catch
            {
                throw;
            }
        }

        private void funVerifyWaferCoordinateXY(DataTable dtInklessMAPContent,
                                                string WaferLot,
                                                string WaferID,
                                                string WaferCoordinateX,
                                                string WaferCoordinateY,
                                                DataTable dtSubstrateMAPState,
                                                string Column,
                                                string Row,
                                                string SubStrateId,
                                                string SubstrateSubIndex)
        {
            try
            {
                // Both wafer coordinates must be integers of 0 or more.
                funVerifyIfItIsAPositiveInteger("WaferCoordinateX", WaferCoordinateX);
                funVerifyIfItIsAPositiveInteger("WaferCoordinateY", WaferCoordinateY);
                //檢查Wafer狀態，Wafer需為良品，且未附著其他Die
                string strWaferComponent = WaferLot + "-" + WaferID.PadLeft(2, '0');
                // The coordinates are placed in the filter as numbers against the map's string
                // columns.
                DataRow[] drinklessMAPContent = dtInklessMAPContent.Select("MaterialLotNo = '" + WaferLot + "' And ComponentNo = '" + strWaferComponent + "' And CoordinateX = " + WaferCoordinateX + " And CoordinateY = " + WaferCoordinateY);
                if (drinklessMAPContent.Length == 0)
                    throw new iMESException.MESException("0000-200015", "[%WaferLot%]: " + WaferLot + ", [%P_WAFERID%]: " + WaferID + ", [%WaferLocationX%]: " + WaferCoordinateX + ", [%WaferLocationY%]: " + WaferCoordinateY + ", [%WAFER IS NOT EXIST%]");

                // Only result 0, which funDtInklessToByteArray maps to Pass, may be attached; any
                // other result throws 0000-203065.
                int intResult = Convert.ToInt32(drinklessMAPContent[0]["Result"]);
                if (intResult != 0)
                    throw new iMESException.MESException("0000-203065", "[%WaferLot%]: " + WaferLot + ", [%P_WAFERID%]: " + WaferID + ", [%WaferLocationX%]: " + WaferCoordinateX + ", [%WaferLocationY%]: " + WaferCoordinateY + ", Die[%MUST BE GOOD%]!!");

                // Uses the substrate state rows, not the decoded map, to learn where the cell's
                // die came from.
                DataRow[] drSubstrateMAPState = dtSubstrateMAPState.Select("ComponentNo = '" + SubStrateId + "' And CoordinateY = '" + Row + "' And CoordinateX = '" + Column + "' And SubstrateSubIndex = '" + SubstrateSubIndex + "'");
                if (drSubstrateMAPState.Length == 0)
                    throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%]tbl_BSubStrateMAPState. [%ComponentNo%]: " + SubStrateId + ", [%CoordinateY%]:" + Row + ", [%CoordinateX%]:" + Column + ", [%SubstrateSubIndex%]:" + SubstrateSubIndex);

                //若不符合F2=F3=F4=F5=0則不可刪除
                if (drSubstrateMAPState[0]["FROMWAFERLOT"].ToString() != WaferLot ||
                    drSubstrateMAPState[0]["FROMWAFERID"].ToString() != WaferID ||
                    drSubstrateMAPState[0]["FROMCOORDINATEX"].ToString() != WaferCoordinateX ||
                    drSubstrateMAPState[0]["FROMCOORDINATEY"].ToString() != WaferCoordinateY)
                {
                    int intAttachStatus = Convert.ToInt16(drinklessMAPContent[0]["ATTACHSTATUS"]);
                    if (intAttachStatus != 0)
                        throw new iMESException.MESException("0000-203065", "[%WaferLot%]: " + WaferLot + ", [%P_WAFERID%]: " + WaferID + ", [%WaferLocationX%]: " + WaferCoordinateX + ", [%WaferLocationY%]: " + WaferCoordinateY + ", [%WAFER IS ATTACHED%]!!");
                }
            }
            catch
            {
                throw;
            }
        }

        private void funVerifyIfThereAreDuplicates(DataTable dtAttachInfo)
        {
            try
            {
                // Copies just the four wafer-die fields from every row, keeping duplicates.
                DataTable dt = dtAttachInfo.DefaultView.ToTable(false, new string[] { "WaferLot", "WaferID", "WaferCoordinateX", "WaferCoordinateY" });
                // Groups rows by lot, id, X and Y as strings; any group of two or more means the
                // same wafer die appears in more than one row.
                var duplicates = dt.AsEnumerable()
                                       .GroupBy(row => new
                                       {
                                           WaferLot = row.Field<string>("WaferLot"),
                                           WaferID = row.Field<string>("WaferID"),
                                           WaferCoordinateX = row.Field<string>("WaferCoordinateX"),
                                           WaferCoordinateY = row.Field<string>("WaferCoordinateY")
                                       })
                                       .Where(group => group.Count() > 1)
                                       .SelectMany(group => group);

                // Throws on the first duplicate row found, so only one duplicate is reported per
                // check.
                foreach (var duplicate in duplicates)
                {
                    throw new iMESException.MESException("0000-200004", $"[%WaferLot%]: {duplicate["WaferLot"]}, " +
                                                                        $"[%WaferID%]: {duplicate["WaferID"]}, " +
                                                                        $"[%WaferCoordinateX%]: {duplicate["WaferCoordinateX"]}, " +
                                                                        $"[%WaferCoordinateY%]: {duplicate["WaferCoordinateY"]}");
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the decoded MAPContent of one wafer record as a table; a record of another
        /// category gives an empty table with the columns only.
        /// </summary>
        public DataTable ShowMAPContentToDtInkless(string MaterialNo,
                                      string MaterialLotNo,
                                     string ComponentNo)
        {
            try
            {
                DataTable dtInklessMAPState = new DataTable();
                ReciveMTLBasis basis = funGetReciveMTLBasis(MaterialNo, MaterialLotNo, ComponentNo);
                dtInklessMAPState = basis.ConvertMAPContentToDtInkless();
                return dtInklessMAPState;
            }
            catch (iMESException.MESException iMESEx)
            {
                throw iMESEx;
            }
            catch (Exception ex)
            {
                throw new iMESException.MESException(defErrCode, ex.Message);
            }
        }

        /// <summary>
        /// Wraps one tbl_BReciveMTLBasis row. The map blob is decompressed lazily into
        /// DecompressedMAPContent, which the Edit methods change in place and the MAPContent getter
        /// compresses again on each read.
        /// </summary>
        class ReciveMTLBasis
        {
            public readonly string MaterialNo;
            public readonly string MaterialLotNo;
            public readonly string ComponentNo;
            public readonly string WaferIdText;
            public readonly int SubstrateSubIndex;
            /// <summary>
            /// Decides which map layout applies; the Edit and Convert methods return early for
            /// records of the other category.
            /// </summary>
            public readonly AssemblyMTLCategoryType AssemblyMTLCategory;
            /// <summary>
            /// The stored compressed blob as loaded; the Edit and Convert methods decompress from
            /// this field, not from the property.
            /// </summary>
            private byte[] mAPContent;
            public readonly byte[] MAPRelationContent;
            /// <summary>
            /// A length of zero means "not yet decompressed", so a map that decompresses to zero
            /// bytes is decompressed again on every call and the getter keeps returning the stored
            /// blob.
            /// </summary>
            private byte[] DecompressedMAPContent = new byte[0];
            public enum AssemblyMTLCategoryType
            {
                None = -999,
                Substrate = 1,
                Wafer = 2,
            }

            public ReciveMTLBasis(DataRow drReciveMTLBasis)
            {
                try
                {
                    MaterialNo = drReciveMTLBasis["MaterialNo"].ToString();
                    MaterialLotNo = drReciveMTLBasis["MaterialLotNo"].ToString();
                    WaferIdText = drReciveMTLBasis["WaferIdText"].ToString();
                    ComponentNo = drReciveMTLBasis["ComponentNo"].ToString();
                    // A DBNull category leaves None; Enum.ToObject accepts undefined numbers too,
                    // and such a record matches neither Substrate nor Wafer.
                    AssemblyMTLCategory = AssemblyMTLCategoryType.None;
                    if (!DBNull.Value.Equals(drReciveMTLBasis["AssemblyMTLCategory"]))
                    {
                        int intAssemblyMTLCategory = Convert.ToInt32(drReciveMTLBasis["AssemblyMTLCategory"]);
                        AssemblyMTLCategory = (AssemblyMTLCategoryType)Enum.ToObject(typeof(AssemblyMTLCategoryType), intAssemblyMTLCategory);
                    }
                    // A DBNull sub-index stores 0, which makes funVerifySubstrateSubIndex refuse
                    // every sub-index.
                    SubstrateSubIndex = 0;
                    if (!DBNull.Value.Equals(drReciveMTLBasis["SubstrateSubIndex"]))
                        SubstrateSubIndex = Convert.ToInt32(drReciveMTLBasis["SubstrateSubIndex"]);
                    if (!DBNull.Value.Equals(drReciveMTLBasis["MAPRelationContent"]))
                        MAPRelationContent = (byte[])drReciveMTLBasis["MAPRelationContent"];
                    if (!DBNull.Value.Equals(drReciveMTLBasis["MAPContent"]))
                        MAPContent = (byte[])drReciveMTLBasis["MAPContent"];
                    // At least one of the two blobs must be present; having only
                    // MAPRelationContent is accepted here.
                    if (DBNull.Value.Equals(drReciveMTLBasis["MAPRelationContent"]) && DBNull.Value.Equals(drReciveMTLBasis["MAPContent"]))
                        throw new iMESException.MESException("0000-200003", "[%CAN NOT BE FOUND%][%MAPContent%], [%MAPRelationContent%]");
                }
                catch
                {
                    throw;
                }
            }

            public byte[] MAPContent
            {
                // Once the buffer is decompressed, every read builds a new zip of the current
                // bytes, so edits become visible through this property; before that the loaded
                // blob is returned as is.
                get
                {
                    if (DecompressedMAPContent.Length != 0)
                    {
                        var bl = new FileCompressor();
                        return bl.Compress(DecompressedMAPContent);
                    }
                    else
                    {
                        return mAPContent;
                    }
                }
                set
                {
                    this.mAPContent = value;
                }
            }
            public void EditSubstrateMAPContent(int SubstrateSubIndex,
                                                int CoordinateY,
                                                int CoordinateX,
                                                int Result)
            {
                try
                {
                    // Silently ignores records that are not substrates.
                    if (AssemblyMTLCategory != AssemblyMTLCategoryType.Substrate)
                        return;
                    var bl = new FileCompressor();
                    // Decompresses once per record, so edits from earlier rows in the same cached
                    // record are kept.
                    if (DecompressedMAPContent.Length == 0)
                        DecompressedMAPContent = bl.Decompress(mAPContent);
                    // Substrate records are 8 bytes: X, Y and sub-index as two-byte big-endian
                    // numbers, then the result byte, then the attach byte.
                    List<byte[]> aryBinarys = funSplitArray(DecompressedMAPContent, 8);
                    foreach (byte[] aryDieContent in aryBinarys)
                    {
                        // Big-endian decode: bytes 0x01 and 0x2C give 1*256 + 44 = 300.
                        int intCoordinateX = (aryDieContent[0] * 256 + aryDieContent[1]);
                        if (intCoordinateX != CoordinateX)
                        {
                            continue;
                        }
                        int intCoordinateY = (aryDieContent[2] * 256 + aryDieContent[3]);
                        if (intCoordinateY != CoordinateY)
                        {
                            continue;
                        }
                        int intSubstrateSubIndex = (aryDieContent[4] * 256 + aryDieContent[5]);
                        if (intSubstrateSubIndex != SubstrateSubIndex)
                        {
                            continue;
                        }
                        //得到區域後進行更正
                        aryDieContent[6] = BitConverter.GetBytes(Result)[0];
                        aryDieContent[7] = BitConverter.GetBytes(1)[0];
                        // Only the first matching record is changed; if none matches, the map is
                        // left as it was.
                        break;
                    }
                    // The chunks are copies, so the buffer is rebuilt from them; without this step
                    // the edit would be lost.
                    IEnumerable<byte> collectDie = (from array in aryBinarys from item in array select item);
                    DecompressedMAPContent = collectDie.ToArray();
                }
                catch
                {
                    throw;
                }
            }

            public void EditInklessMAPContent(int WaferCoordinateX,
                                              int WaferCoordinateY)
            {
                try
                {
                    // Silently ignores records that are not wafers.
                    if (AssemblyMTLCategory != AssemblyMTLCategoryType.Wafer)
                        return;
                    var bl = new FileCompressor();
                    if (DecompressedMAPContent.Length == 0)
                        DecompressedMAPContent = bl.Decompress(mAPContent);
                    // Wafer records are also 8 bytes long, but only X and Y, the first four bytes,
                    // are used to find the die.
                    List<byte[]> aryBinarys = funSplitArray(DecompressedMAPContent, 8);
                    foreach (byte[] aryDieContent in aryBinarys)
                    {
                        int intCoordinateX = (aryDieContent[0] * 256 + aryDieContent[1]);
                        if (intCoordinateX != WaferCoordinateX)
                        {
                            continue;
                        }
                        int intCoordinateY = (aryDieContent[2] * 256 + aryDieContent[3]);
                        if (intCoordinateY != WaferCoordinateY)
                        {
                            continue;
                        }
                        //得到區域後再進行設定
                        aryDieContent[7] = BitConverter.GetBytes(1)[0];
                        break;
                    }
                    // Rebuilds the buffer from the edited chunk copies, as in
                    // EditSubstrateMAPContent.
                    IEnumerable<byte> collectDie = (from array in aryBinarys from item in array select item);
                    DecompressedMAPContent = collectDie.ToArray();
                }
                catch
                {
                    throw;
                }
            }

            //MES提供的MAPRelationContent直接轉成DataTable回傳
            public DataTable ConvertMAPRelationContentToDataTable()
            {
                try
                {
                    var bl = new FileCompressor();
                    // Decompresses the first zip entry and decodes it with Encoding.Default,
                    // matching how funGetCompressedMAPRelationByteArray_* wrote it.
                    byte[] aryBinary = bl.Decompress(this.MAPRelationContent);
                    string strCSV = System.Text.Encoding.Default.GetString(aryBinary);
                    DataTable dtReturnTable = funConvertCsvToDataTable(strCSV);
                    return dtReturnTable;
                }
                catch (Exception)
                {
                    // Any failure is replaced by 0000-200091 naming the lot and component; the
                    // original exception is not kept.
                    throw new iMESException.MESException("0000-200091", "[%CANNOT%][%LOADDATA%]tbl_BReciveMTLBasis.MAPRelationContent. [%MaterialLotNo%]:" + MaterialLotNo + ", [%ComponentNo%]:" + ComponentNo);
                }
            }

            private DataTable funConvertCsvToDataTable(string strCSV)
            {
                try
                {
                    DataTable inklessMAPContent = new DataTable("MAPState");
                    // Use Microsoft.VisualBasic.FileIO.TextFieldParser to parse the CSV string
                    using (var parser = new TextFieldParser(new StringReader(strCSV)))
                    {
                        parser.HasFieldsEnclosedInQuotes = true;
                        parser.SetDelimiters(",");

                        while (!parser.EndOfData)
                        {
                            string[] fields = parser.ReadFields();

                            // If the inklessMAPContent table doesn't have columns yet, add them
                            if (inklessMAPContent.Columns.Count == 0)
                            {
                                foreach (string field in fields)
                                {
                                    inklessMAPContent.Columns.Add(new DataColumn(field.Trim('"'), typeof(string)));
                                }
                            }
                            else
                            {
                                // Add rows to the datatable, removing the quotation marks
                                inklessMAPContent.Rows.Add(fields.Select(item => item.Trim('"')).ToArray());
                            }
                        }
                    }

                    return inklessMAPContent;
                }
                catch
                {
                    throw;
                }
            }

            public DataTable ConvertMAPContentToDtInkless()
            {
                try
                {
                    // The seven columns are always present, even when the record is not a wafer
                    // and the table has no rows.
                    DataTable dtInklessTemp = new DataTable("InklessMAP");
                    dtInklessTemp.Columns.Add("MATERIALLOTNO", typeof(string));
                    dtInklessTemp.Columns.Add("COMPONENTNO", typeof(string));
                    dtInklessTemp.Columns.Add("COORDINATEX", typeof(string));
                    dtInklessTemp.Columns.Add("COORDINATEY", typeof(string));
                    dtInklessTemp.Columns.Add("BINNO", typeof(string));
                    dtInklessTemp.Columns.Add("RESULT", typeof(string));
                    dtInklessTemp.Columns.Add("ATTACHSTATUS", typeof(string));

                    if (AssemblyMTLCategory != AssemblyMTLCategoryType.Wafer)
                        return dtInklessTemp;
                    var bl = new FileCompressor();
                    if (DecompressedMAPContent.Length == 0)
                        DecompressedMAPContent = bl.Decompress(mAPContent);
                    // Wafer maps must be whole 8-byte records; any other length throws
                    // 0000-200015.
                    if (DecompressedMAPContent.Length % 8 != 0)
                        throw new iMESException.MESException("0000-200015", "[%MAPContent%][%FORMAT ERROR%]. [%MaterialNo%]: " + MaterialNo + ", [%MaterialLotNo%]: " + MaterialLotNo + ", [%ComponentNo%]: " + ComponentNo);
                    List<byte[]> aryBinarys = funSplitArray(DecompressedMAPContent, 8);
                    foreach (byte[] aryDieContent in aryBinarys)
                    {
                        // Layout: X two bytes, Y two bytes, result one byte, bin number two bytes,
                        // attach one byte. Bytes 0,5,0,12,0,0,3,1 give X 5, Y 12, result 0, bin 3,
                        // attach 1.
                        int intCoordinateX = (aryDieContent[0] * 256 + aryDieContent[1]);
                        int intCoordinateY = (aryDieContent[2] * 256 + aryDieContent[3]);
                        int intResult = aryDieContent[4];
                        int intBinNo = (aryDieContent[5] * 256 + aryDieContent[6]);
                        int intAttachStatus = aryDieContent[7];
                        // Numbers are stored in string columns, so 300 becomes "300" and later
                        // lookups compare text.
                        dtInklessTemp.Rows.Add(MaterialLotNo, ComponentNo, intCoordinateX, intCoordinateY, intBinNo, intResult, intAttachStatus);
                    }
                    return dtInklessTemp;
                }
                catch
                {
                    throw;
                }
            }

            /// <summary>
            /// Same column set as the wafer decoder except SUBSTRATESUBINDEX in place of BINNO;
            /// empty when the record is not a substrate.
            /// </summary>
            public DataTable ConvertMAPContentToDtSubstrate()
            {
                try
                {
                    DataTable dtSubstrateTemp = new DataTable("Substrate");
                    dtSubstrateTemp.Columns.Add("MATERIALLOTNO", typeof(string));
                    dtSubstrateTemp.Columns.Add("COMPONENTNO", typeof(string));
                    dtSubstrateTemp.Columns.Add("COORDINATEX", typeof(string));
                    dtSubstrateTemp.Columns.Add("COORDINATEY", typeof(string));
                    dtSubstrateTemp.Columns.Add("SUBSTRATESUBINDEX", typeof(string));
                    dtSubstrateTemp.Columns.Add("RESULT", typeof(string));
                    dtSubstrateTemp.Columns.Add("ATTACHSTATUS", typeof(string));

                    if (AssemblyMTLCategory != AssemblyMTLCategoryType.Substrate)
                        return dtSubstrateTemp;

                    var bl = new FileCompressor();
                    if (DecompressedMAPContent.Length == 0)
                        DecompressedMAPContent = bl.Decompress(mAPContent);

                    List<byte[]> aryBinarys = funSplitArray(DecompressedMAPContent, 8);
                    foreach (byte[] aryDieContent in aryBinarys)
                    {
                        // Bytes 0,2,0,7,0,3,1,0 give X 2, Y 7, sub-index 3, result 1, attach 0.
                        int intCoordinateX = (aryDieContent[0] * 256 + aryDieContent[1]);
                        int intCoordinateY = (aryDieContent[2] * 256 + aryDieContent[3]);
                        int intSubstrateSubIndex = (aryDieContent[4] * 256 + aryDieContent[5]);
                        int intResult = aryDieContent[6];
                        int intAttachStatus = aryDieContent[7];
                        dtSubstrateTemp.Rows.Add(MaterialLotNo, ComponentNo, intCoordinateX, intCoordinateY, intSubstrateSubIndex, intResult, intAttachStatus);
                    }
                    return dtSubstrateTemp;
                }
                catch
                {
                    throw;
                }
            }



            /// <summary>
            /// Returns copies of consecutive slices; the last slice is shorter when the length is
            /// not a multiple of the chunk size, so 20 bytes with size 8 give 8, 8 and 4.
            /// </summary>
            private List<byte[]> funSplitArray(byte[] array, int chunkSize)
            {
                try
                {
                    List<byte[]> chunks = new List<byte[]>();
                    for (int i = 0; i < array.Length; i += chunkSize)
                    {
                        int length = Math.Min(chunkSize, array.Length - i);
                        byte[] chunk = new byte[length];
                        Array.Copy(array, i, chunk, 0, length);
                        chunks.Add(chunk);
                    }
                    return chunks;
                }
                catch
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Wraps a byte payload in a single-entry zip held in memory and reads back the first
        /// entry, using Ionic.Zip.
        /// </summary>
        class FileCompressor
        {
            public byte[] Compress(string strCSV)
            {
                // Strings are encoded with Encoding.Default and stored as TEMP.csv; raw bytes are
                // stored as TEMP.txt. The entry name does not affect Decompress.
                byte[] aryBinary = System.Text.Encoding.Default.GetBytes(strCSV);
                return Compress(aryBinary, "TEMP.csv");
            }
            public byte[] Compress(byte[] aryBinary)
            {
                return Compress(aryBinary, "TEMP.txt");
            }
            public byte[] Compress(byte[] aryBinary, string FileName)
            {
                //檔案壓縮
                //zip檔存放至記憶體中
                using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
                {
                    //zip壓縮流與檔案名稱
                    using (Ionic.Zip.ZipOutputStream s = new Ionic.Zip.ZipOutputStream(ms))
                    {
                        s.CompressionLevel = Ionic.Zlib.CompressionLevel.BestCompression;
                        s.PutNextEntry(FileName);
                        s.Write(aryBinary, 0, aryBinary.Length);
                    }
                    return ms.ToArray();
                }
            }
            public byte[] Decompress(byte[] aryZipContent)
            {
                try
                {
                    using (System.IO.MemoryStream msZip = new System.IO.MemoryStream(aryZipContent))
                    using (Ionic.Zip.ZipFile zip = Ionic.Zip.ZipFile.Read(msZip))
                    {
                        // Returns on the first entry and ignores any others.
                        foreach (var a in zip.Entries)
                        {
                            using (System.IO.MemoryStream msEntry = new System.IO.MemoryStream())
                            {
                                a.Extract(msEntry);
                                return msEntry.ToArray();
                            }
                        }
                    }
                    // Reached only for an archive with no entries.
                    throw new System.IO.FileNotFoundException();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Turns filtered raw attach rows into parallel per-row arrays for the array-bound UPDATEs;
        /// values shared by the whole call are repeated once per row so every array has the same
        /// length.
        /// </summary>
        class ParameterFactory
        {
            /// <summary>
            /// The substrate-side lists and the wafer-side lists are both filled by
            /// LoadAttachRawData and read by the two Get...VarcharParameter methods.
            /// </summary>
            private List<string> ResultList;
            private List<string> AttachEquipmentNoList;
            private List<string> AttachLotNoList;
            private List<string> AttachLogGroupSerialList;
            private List<string> WaferLotList;
            private List<string> WaferIDList;
            private List<string> WaferComponentList;
            private List<string> WaferIDTextList;
            private List<string> BinNoList;
            private List<string> WaferCoordinateXList;
            private List<string> WaferCoordinateYList;
            private List<string> UserNoList;
            private List<DateTime> EvevtTimeList;
            private List<string> SubstrateMaterialLotNoList;
            private List<string> SubStrateIdList;
            private List<string> CoordinateXList;
            private List<string> CoordinateYList;
            private List<string> SubstrateSubIndexList;

            /// <summary>
            /// Call-wide values fixed at construction and copied into every row.
            /// </summary>
            private string EquipmentNo;
            private string LotNo;
            private string LogGroupSerial;
            private string UserNo;
            private DateTime EvevtTime;
            public ParameterFactory(string strEquipmentNo,
                              string strLotNo,
                              string strLogGroupSerial,
                              string strUserNo,
                              DateTime dEvevtTime)
            {
                try
                {
                    EquipmentNo = strEquipmentNo;
                    LotNo = strLotNo;
                    LogGroupSerial = strLogGroupSerial;
                    UserNo = strUserNo;
                    EvevtTime = dEvevtTime;
                    // Lists start empty, so the Get methods return empty arrays before any load.
                    Clear();
                }
                catch
                {
                    throw;
                }
            }

            private void Clear()
            {
                try
                {
                    // Replaces every list with a new one; the arrays handed out earlier by ToArray
                    // are separate copies and stay as they were.
                    ResultList = new List<string>();
                    AttachEquipmentNoList = new List<string>();
                    AttachLotNoList = new List<string>();
                    AttachLogGroupSerialList = new List<string>();
                    WaferLotList = new List<string>();
                    WaferIDList = new List<string>();
                    WaferComponentList = new List<string>();
                    WaferIDTextList = new List<string>();
                    BinNoList = new List<string>();
                    WaferCoordinateXList = new List<string>();
                    WaferCoordinateYList = new List<string>();
                    UserNoList = new List<string>();
                    EvevtTimeList = new List<DateTime>();
                    SubstrateMaterialLotNoList = new List<string>();
                    SubStrateIdList = new List<string>();
                    CoordinateXList = new List<string>();
                    CoordinateYList = new List<string>();
                    SubstrateSubIndexList = new List<string>();
                }
                catch
                {
                    throw;
                }
            }

            public void LoadAttachRawData(DataTable dtAttachRawData)
            {
                try
                {
                    // Clears first so each load reflects only the rows passed in; the update
                    // helpers call this once per mode.
                    Clear();
                    foreach (DataRow dr in dtAttachRawData.Rows)
                    {
                        AttachEquipmentNoList.Add(EquipmentNo);
                        AttachLotNoList.Add(LotNo);
                        AttachLogGroupSerialList.Add(LogGroupSerial);
                        UserNoList.Add(UserNo);
                        EvevtTimeList.Add(EvevtTime);

                        string WaferLot = dr["WaferLot"].ToString();
                        string WaferId = dr["WaferId"].ToString();
                        // Same "lot-NN" component string as elsewhere; it becomes the wafer
                        // table's COMPONENTNO.
                        string WaferCoomponent = WaferLot + "-" + WaferId.PadLeft(2, '0');
                        WaferLotList.Add(WaferLot);
                        WaferIDList.Add(WaferId);
                        WaferComponentList.Add(WaferCoomponent);
                        WaferIDTextList.Add(dr["WaferIDText"].ToString());
                        // BinNo, WaferIDText, SubstrateResult and SubstrateMaterialLotNo come from
                        // the columns filled during verification, or from the upload when it
                        // provided them.
                        BinNoList.Add(dr["BinNo"].ToString());
                        WaferCoordinateXList.Add(dr["WaferCoordinateX"].ToString());
                        WaferCoordinateYList.Add(dr["WaferCoordinateY"].ToString());

                        ResultList.Add(dr["SubstrateResult"].ToString());
                        SubstrateMaterialLotNoList.Add(dr["SubstrateMaterialLotNo"].ToString());
                        SubStrateIdList.Add(dr["SubStrateId"].ToString());
                        // Column feeds the X lists and Row the Y lists, matching the map lookups.
                        CoordinateXList.Add(dr["Column"].ToString());
                        CoordinateYList.Add(dr["Row"].ToString());
                        SubstrateSubIndexList.Add(dr["SubstrateSubIndex"].ToString());
                    }
                }
                catch
                {
                    throw;
                }
            }

            public Dictionary<string, string[]> GetSubstrateVarcharParameter()
            {
                try
                {
                    // Keys must match the substrate UPDATE's placeholders; the wafer values are
                    // stored under the FROM* names.
                    var dic_S = new Dictionary<string, string[]>
                    {
                        { "RESULT", ResultList.ToArray() },
                        { "ATTACHEQUIPMENTNO", AttachEquipmentNoList.ToArray() },
                        { "ATTACHLOTNO", AttachLotNoList.ToArray() },
                        { "ATTACHLOGGROUPSERIAL", AttachLogGroupSerialList.ToArray() },
                        { "FROMWAFERLOT", WaferLotList.ToArray() },
                        { "FROMWAFERID", WaferIDList.ToArray() },
                        { "FROMWAFERIDTEXT", WaferIDTextList.ToArray() },
                        { "FROMWAFERBINNO", BinNoList.ToArray() },
                        { "FROMCOORDINATEX", WaferCoordinateXList.ToArray() },
                        { "FROMCOORDINATEY", WaferCoordinateYList.ToArray() },
                        { "USERNO", UserNoList.ToArray() },
                        { "MATERIALLOTNO", SubstrateMaterialLotNoList.ToArray() },
                        { "COMPONENTNO", SubStrateIdList.ToArray() },
                        { "COORDINATEX", CoordinateXList.ToArray() },
                        { "COORDINATEY", CoordinateYList.ToArray() },
                        { "SUBSTRATESUBINDEX", SubstrateSubIndexList.ToArray() }
                    };
                    return dic_S;
                }
                catch
                {
                    throw;
                }
            }

            public Dictionary<string, string[]> GetInklessVarcharParameter()
            {
                try
                {
                    // Here the substrate values go under SUBSTRATE* names and the wafer component
                    // and coordinates are the row keys.
                    var dic_S = new Dictionary<string, string[]>
                    {
                        { "ATTACHEQUIPMENTNO", AttachEquipmentNoList.ToArray() },
                        { "ATTACHLOTNO", AttachLotNoList.ToArray() },
                        { "ATTACHLOGGROUPSERIAL", AttachLogGroupSerialList.ToArray() },
                        { "SUBSTRATEMATERIALLOTNO", SubstrateMaterialLotNoList.ToArray() },
                        { "SUBSTRATECOMPONENTNO", SubStrateIdList.ToArray() },
                        { "SUBSTRATECOORDINATEX", CoordinateXList.ToArray() },
                        { "SUBSTRATECOORDINATEY", CoordinateYList.ToArray() },
                        { "SUBSTRATESUBINDEX", SubstrateSubIndexList.ToArray() },
                        { "USERNO", UserNoList.ToArray() },
                        { "COMPONENTNO", WaferComponentList.ToArray() },
                        { "COORDINATEX", WaferCoordinateXList.ToArray() },
                        { "COORDINATEY", WaferCoordinateYList.ToArray() }
                    };
                    return dic_S;
                }
                catch
                {
                    throw;
                }
            }

            /// <summary>
            /// Shared by both UPDATEs; every entry is the single event time given to the
            /// constructor.
            /// </summary>
            public Dictionary<string, DateTime[]> GetDateTimeParameter()
            {
                try
                {
                    var dic_D = new Dictionary<string, DateTime[]>
                    {
                        { "EVENTTIME", EvevtTimeList.ToArray() }
                    };
                    return dic_D;
                }
                catch
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Bundles the data loaded once per substrate in funCheckDieAttachInfo and passed to the
        /// verify and fill helpers.
        /// </summary>
        struct AttachSubstrate
        {
            public ReciveMTLBasis SubstrateBasis;
            public DataTable dtSubStrateMAPState;
            public DataTable dtSubStrateMAPContent;
            public DataTable dtWIPEQPMTLState_Comp;
        }

        /// <summary>
        /// Bundles the data loaded once per wafer for the verify and fill helpers.
        /// </summary>
        struct AttachWafer
        {
            public ReciveMTLBasis InklessBasis;
            public DataTable dtInklessMAPContent;
            public DataTable dtWIPEQPMTLState_Comp;
        }

        /// <summary>
        /// The values match the DieAttachMode column numbers 1 and 2 used in the row filters and in
        /// funVerifyColumnRow.
        /// </summary>
        enum DieAttachMode
        {
            FirstAttach = 1,
            SecondAttach = 2
        }
    }
}
