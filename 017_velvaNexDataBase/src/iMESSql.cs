/*
 * Wraps ADO.NET access to Oracle and SQL Server, with some OleDb support. It opens connections
 * from configuration keys, builds provider-specific commands and adapters, and runs queries and
 * writes. Most write methods read row limits from tblSYSDMLMonitor on a short-lived connection,
 * then open a second connection and run every statement in one transaction. Each statement is
 * first rewritten from Oracle syntax when the target is another database, and its affected rows
 * are checked against the limits. Audit rows go to tblSYSTrans through the same command, and the
 * call then commits, or rolls back and rethrows. Configuration is read through AppSettings on each
 * call; no static state is kept.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Diagnostics;
using System.Text;
using System.Data.OleDb;
using System.Data.SqlClient;
using Oracle.ManagedDataAccess.Client;
using Microsoft.VisualBasic;
using System.Data.Common;
using velvaNex.Base;
using velvaNex.Settings;

namespace velvaNex.DataBase
{
    /// <summary>
    /// Static holder for every helper below; it keeps no state, so each method takes its
    /// connection, connection string or database-type text as arguments and reads configuration
    /// afresh when it needs a default. Database-type strings are compared with exact lowercase
    /// literals such as "oracle" and "mssql", so a caller passing "Oracle" falls into the
    /// unsupported branches.
    /// </summary>
    public static class iMESSql
    {
        #region Private Constant

        /// <summary>
        /// Configuration key suffixes. A connection key such as "ERP" is prepended to each, so the
        /// ERP settings are read from "ERPDatabaseType", "ERPConnectionString" and
        /// "ERPDatabasePassword", while the empty key reads the unprefixed names.
        /// </summary>
        private const string KEY_TYPE = "DatabaseType";
        private const string KEY_CONN = "ConnectionString";
        private const string KEY_PWD = "DatabasePassword";

        /// <summary>
        /// Default Time-out seconds of DB Command.
        /// </summary>
        private const int DBCMD_TIMEOUT = 30;

        #endregion

        #region Public - Database 基礎方法

        /// <summary>
        /// 檢查字串是否存在單引號，若存在則自動異動字串，讓存入資料庫時不會出現錯誤。
        /// </summary>
        /// <param name="SingleString"></param>
        /// <returns>ULocalString</returns>
        /// <remarks></remarks>
        public static string ChkSingleQuation(string SingleString)
        {
            // Doubles every single quote so the text can sit inside a SQL string literal. An empty
            // string is returned as is, and text without any quote skips the scan entirely and
            // comes back unchanged.
            string ULocalString = "";
            try
            {
                if (SingleString == "")
                    ULocalString = SingleString;
                else if (Strings.InStr(1, SingleString, "'", Microsoft.VisualBasic.CompareMethod.Binary) != 0)
                {
                    var intCounter = 0;
                    int LoopCounter;
                    string ULocalLeft;
                    string ULocalRight;
                    var LocalNewString = SingleString;
                    // The loop walks positions of the original string while inserting into the
                    // copy; intCounter counts quotes already doubled, so LoopCounter + intCounter
                    // is the same quote's position in the copy. Trace for "a'b'c": at position 2
                    // the copy becomes "a''b'c" and intCounter is 1; at position 4 the quote sits
                    // at 5 in the copy, which becomes "a''b''c".
                    for (LoopCounter = 1; LoopCounter <= Strings.Len(SingleString); LoopCounter++)
                    {
                        if (Strings.Mid(SingleString, LoopCounter, 1) == "'")
                        {
                            // Left keeps the copy up to and including this quote, right takes
                            // everything after it, and the extra quote goes between them. The
                            // right length, copy length minus LoopCounter minus intCounter, is
                            // exactly the remaining characters because the copy is intCounter
                            // characters longer than the original.
                            ULocalLeft = Strings.Mid(LocalNewString, 1, (LoopCounter + intCounter));
                            ULocalRight = Strings.Mid(LocalNewString, (LoopCounter + intCounter) + 1, Strings.Len(LocalNewString) - LoopCounter - intCounter);
                            LocalNewString = ULocalLeft + "'" + ULocalRight;
                            intCounter += 1;
                        }
                    }
                    ULocalString = LocalNewString;
                }
                else
                    ULocalString = SingleString;
            }
            catch (Exception ex)
            {
                // Rethrows without wrapping, so the caller sees the original exception type and
                // stack.
                throw;
            }

            return ULocalString;
        }

        /// <summary>
        /// Cuts the original string to a specific byte.
        /// </summary>
        /// <param name="OriginalString">string to cut</param>
        /// <param name="ByteLimit">the cutted string byte length</param>
        /// <returns></returns>
        public static string GetStringInByteLimit(string OriginalString, int ByteLimit)
        {
            try
            {
                // Length is measured in UTF-8 bytes, not characters, so text with multibyte
                // characters is cut earlier than its character count suggests.
                if (System.Text.Encoding.UTF8.GetBytes(OriginalString).Length > ByteLimit)
                {
                    int strLength;
                    strLength = OriginalString.Length;
                    string result;
                    result = OriginalString.Substring(0, strLength);
                    // Removes one trailing character per pass until the UTF-8 size fits the limit.
                    // Example with limit 4 and "ab中" (1 + 1 + 3 = 5 bytes): one pass drops the
                    // last character, leaving "ab" at 2 bytes.
                    while (System.Text.Encoding.UTF8.GetBytes(result).Length > ByteLimit || strLength == 0)
                    {
                        strLength -= 1;
                        result = OriginalString.Substring(0, strLength);
                    }
                    return result;
                }
                else
                    return OriginalString;
            }
            catch (Exception ex)
            {
                // Any exception, including the ArgumentNullException that GetBytes raises for a
                // null input, is swallowed and the original argument is returned unchanged.
                return OriginalString;
            }

        }

        /// <summary>
        /// 確認一個對象是否存在于tblINVInventoryBasis/tblSMDAreaBasis/tblEQPGroupBasis/tblEQPEquipmentBasis
        /// </summary>
        /// <param name="ObjectNo">object no</param>
        /// <param name="ObjectType">0:Inv/Eqp/Eqpgrp 1:Area/Eqp/Eqpgrp 2:Area/Inv/Eqpgrp 3:AreaBasis 4:Area/Inv/Eqp 5:Eqpgrp/Inv</param>
        /// <param name="cnnTemp">database connection</param>
        /// <param name="Message">output</param>
        /// <returns>if objects exists return false, or return true</returns>
        /// <remarks></remarks>
        public static bool ChkObjectForSMDLayout(string ObjectNo, int ObjectType, IDbConnection cnnTemp, ref string Message)
        {
            // The result starts as true, meaning the number is free; it turns false as soon as any
            // probed table holds the number, with Message naming that table. ObjectType picks
            // which basis tables are probed; 3 and any value outside 0 to 5 add no queries, so the
            // loop is skipped and true comes back with Message untouched.
            bool ULocalBoolean = true;
            IDbCommand cmmTemp;
            IDataReader IDR;
            var collection = new Collection();
            // Quotes are doubled once here and the escaped value is embedded in every probe below,
            // while Message is built from the raw ObjectNo.
            string strObjectNo = ChkSingleQuation(ObjectNo);
            try
            {
                if (ObjectType == 0)
                {
                    collection.Add("Select EquipmentGroup From tblEQPGroupBasis Where EquipmentGroup='" + strObjectNo + "'");
                    collection.Add("Select EquipmentNo From tblEQPEquipmentBasis Where EquipmentNo='" + strObjectNo + "'");
                    collection.Add("Select InventoryNo From tblINVInventoryBasis Where InventoryNo='" + strObjectNo + "'");
                }
                else if (ObjectType == 1)
                {
                    collection.Add("Select AreaNo From tblSMDAreaBasis Where AreaNo='" + strObjectNo + "'");
                    collection.Add("Select EquipmentGroup From tblEQPGroupBasis Where EquipmentGroup='" + strObjectNo + "'");
                    collection.Add("Select EquipmentNo From tblEQPEquipmentBasis Where EquipmentNo='" + strObjectNo + "'");
                }
                else if (ObjectType == 2)
                {
                    collection.Add("Select AreaNo From tblSMDAreaBasis Where AreaNo='" + strObjectNo + "'");
                    collection.Add("Select EquipmentGroup From tblEQPGroupBasis Where EquipmentGroup='" + strObjectNo + "'");
                    collection.Add("Select InventoryNo From tblINVInventoryBasis Where InventoryNo='" + strObjectNo + "'");
                }
                else if (ObjectType == 3)
                {
                    //Do Nothing
                }
                else if (ObjectType == 4)
                {
                    collection.Add("Select AreaNo From tblSMDAreaBasis Where AreaNo='" + strObjectNo + "'");
                    collection.Add("Select EquipmentNo From tblEQPEquipmentBasis Where EquipmentNo='" + strObjectNo + "'");
                    collection.Add("Select InventoryNo From tblINVInventoryBasis Where InventoryNo='" + strObjectNo + "'");
                }
                else if (ObjectType == 5)
                {
                    collection.Add("Select EquipmentGroup From tblEQPGroupBasis Where EquipmentGroup='" + strObjectNo + "'");
                    collection.Add("Select InventoryNo From tblINVInventoryBasis Where InventoryNo='" + strObjectNo + "'");
                }

                int LoopCounter;
                // Collection is the Visual Basic collection, indexed from 1 to Count. Probes run
                // in insertion order and the first hit stops the loop, so when the number exists
                // in several tables only the first in that order is reported; for type 0 a match
                // in EquipmentGroup is reported before EquipmentBasis is even queried.
                for (LoopCounter = 1; LoopCounter <= collection.Count; LoopCounter++)
                {
                    // Each probe runs on the caller's connection; reader and command are closed
                    // and disposed before the next probe, leaving the caller's connection free for
                    // the next query.
                    cmmTemp = CreateCommand(collection[LoopCounter].ToString(), cnnTemp);
                    IDR = cmmTemp.ExecuteReader();
                    if (IDR.Read())
                    {
                        // The matched table is recovered from the query text with a
                        // case-insensitive search; each built query names exactly one table, so
                        // exactly one of these branches fires.
                        if (Strings.InStr(collection[LoopCounter].ToString(), "tblSMDAreaBasis", Microsoft.VisualBasic.CompareMethod.Text) > 0)
                            Message = ObjectNo + " [%is exist in%] [%AreaBasis%]";
                        else if (Strings.InStr(collection[LoopCounter].ToString(), "tblINVInventoryBasis", Microsoft.VisualBasic.CompareMethod.Text) > 0)
                            Message = ObjectNo + " [%is exist in%] [%InventoryBasis%]";
                        else if (Strings.InStr(collection[LoopCounter].ToString(), "tblEQPEquipmentBasis", Microsoft.VisualBasic.CompareMethod.Text) > 0)
                            Message = ObjectNo + " [%is exist in%] [%EquipmentBasis%]";
                        else if (Strings.InStr(collection[LoopCounter].ToString(), "tblEQPGroupBasis", Microsoft.VisualBasic.CompareMethod.Text) > 0)
                            Message = ObjectNo + " [%is exist in%] [%EquipmentGroup%]";
                        // Reader and command are released on the hit path too, because break skips
                        // the cleanup at the end of the loop body.
                        IDR.Close();
                        cmmTemp.Dispose();
                        ULocalBoolean = false;
                        break;
                    }
                    IDR.Close();
                    cmmTemp.Dispose();
                }
            }
            catch (Exception ex)
            {
                // The false value never reaches a caller because the exception is rethrown; any
                // database error propagates unchanged.
                ULocalBoolean = false;
                throw;
            }
            finally
            {
                //none
            }

            return ULocalBoolean;
        }

        /// <summary>
        /// 初始批次計數器 <br/>
        /// 1.Table tblSysSerialNo，初始最佳化批次號產生機制 <br/>
        /// 2.Sequence BRBATCHSERIAL，初始新模具大抽予功能規劃更改機制 <br/>
        /// 批次號產生格式:B+YYMM+目前最大批號(8碼) <br/>
        /// </summary>
        /// <param name="cnnTemp"></param>
        /// <returns>InitBRBatchSerial</returns>
        /// <remarks></remarks>
        public static string InitBRBatchSerial(IDbConnection cnnTemp, string strDataBaseType, string strConnectionString)
        {
            IDbCommand cmmTemp;
            IDataReader dr;
            string ULocalSQL;
            int intNewBatNo = 0;
            string InitBRBatchSerial = "Null";
            try
            {
                // Any type other than "oracle" keeps the counter in the tblSysSerialNo row whose
                // FunctionName is 'BRBatchSerial'; Oracle uses a database sequence instead. Both
                // paths end in the same string formatting below.
                if (strDataBaseType != "oracle")
                {
                    // Up to three passes implement an optimistic increment: read the current
                    // value, then update only if the row still holds it. Another caller that
                    // updated first leaves zero matching rows, the checked update throws, and the
                    // pass repeats with a fresh read; a failure on the third pass is rethrown.
                    for (int retryCount = 0; retryCount <= 2; retryCount++)
                    {
                        //1.Table tblSysSerialNo
                        ULocalSQL = "Select SerialNo From tblSysSerialNo Where FunctionName='BRBatchSerial'";
                        cmmTemp = CreateCommand(ULocalSQL, cnnTemp);
                        // ExecuteScalar returns null when no row matches, which means the counter
                        // row has not been created yet.
                        object intMaxValue = cmmTemp.ExecuteScalar();
                        if (intMaxValue == null)
                        {
                            intNewBatNo = 1;
                            ULocalSQL = "Insert Into tblSysSerialNo (FunctionName, SerialNo) Values ('BRBatchSerial', 1)";
                            // The insert runs through ExecuteSQLNoneQuery on its own connection
                            // and transaction, separate from cnnTemp, and is committed before this
                            // method continues.
                            iMESSql.ExecuteSQLNoneQuery(strDataBaseType, strConnectionString, ref ULocalSQL);
                        }
                        else
                        {
                            int currentSerialNo = Convert.ToInt32(intMaxValue);
                            // Serials wrap after eight digits: a stored 99999998 becomes 99999999,
                            // and a stored 99999999 restarts at 1, keeping the value inside the
                            // eight-digit slot of the final string.
                            if (Convert.ToInt64(intMaxValue) < 99999999)
                                intNewBatNo = Convert.ToInt32(intMaxValue) + 1;
                            else
                                intNewBatNo = 1;
                            Collection colSQL = new Collection();
                            Collection colSQL_Rows = new Collection();
                            // The WHERE on the old SerialNo is the concurrency guard: if another
                            // process moved the value in between, the update matches no row.
                            ULocalSQL = "Update tblSysSerialNo Set SerialNo=" + intNewBatNo.ToString() + " Where FunctionName='BRBatchSerial' And SerialNo=" + currentSerialNo.ToString();
                            colSQL.Add(ULocalSQL);
                            // Expected count 1 makes ExecuteSQLNoneQuery_ChkRowCount demand
                            // exactly one changed row; zero rows raises 0000-200034, which the
                            // catch below turns into another pass unless this is the last one.
                            colSQL_Rows.Add(1);
                            try
                            {
                                iMESSql.ExecuteSQLNoneQuery_ChkRowCount(strDataBaseType, strConnectionString, colSQL, colSQL_Rows);
                                // Break ends the retry loop once the guarded update has committed
                                // on its own connection.
                                break;
                            }
                            catch (Exception ex) { if (retryCount == 2) throw; }
                        }
                        cmmTemp.Dispose();
                    }
                }
                else
                {
                    //1.Sequence
                    ULocalSQL = "Select Object_Name "
                              + "from User_Objects Where Object_Type = 'SEQUENCE' And Object_Name = 'BRBATCHSERIAL'";
                    // Oracle path: looks for the sequence among the current schema's User_Objects
                    // and creates it on first use. Reusing cmmTemp afterwards works because the
                    // reader is closed before CommandText changes.
                    cmmTemp = CreateCommand(ULocalSQL, cnnTemp);
                    dr = cmmTemp.ExecuteReader();
                    if (!dr.Read())
                    {
                        // Creation goes through ExecuteSQLNoneQuery on a separate connection. The
                        // sequence cycles between 0 and 99999999, matching the eight-digit slot,
                        // and caches 20 values.
                        ULocalSQL = "Create Sequence BRBATCHSERIAL  Increment by 1  "
                                    + "Start with 1  MaxValue 99999999 MinValue 0 Cycle Cache 20";
                        iMESSql.ExecuteSQLNoneQuery(strDataBaseType, strConnectionString, ref ULocalSQL);
                    }
                    dr.Close();

                    // NextVal both reserves and returns the number, so concurrent callers get
                    // distinct values without the retry loop the table path needs.
                    ULocalSQL = "Select BRBATCHSERIAL.NextVal as NextValue From Dual";
                    cmmTemp.CommandText = ULocalSQL;
                    dr = cmmTemp.ExecuteReader();
                    if (dr.Read())
                        intNewBatNo = Convert.ToInt32(dr["NextValue"]);
                    else
                        throw new iMESException.MESException("0000-200032", "Get NextVal of sequence object:BRBATCHSERIAL fail !");
                    dr.Close();

                    cmmTemp.Dispose();
                }
                var ULocalDate = DateTime.Now;
                // Format is "B", then the last two digits of the year (Mid from character 3 of the
                // four-digit year), the month padded to two digits, and the serial padded to
                // eight. Serial 57 in month 3 gives "B" + YY + "03" + "00000057", thirteen
                // characters in all.
                InitBRBatchSerial = "B" + Strings.Mid(ULocalDate.Year.ToString(), 3, 2)
                              + Strings.Format(ULocalDate.Month, "00") + Strings.Format(intNewBatNo, "00000000");
            }
            catch (Exception ex)
            {
                // The "fail" value is overwritten by the rethrow; callers only ever see a serial
                // string or an exception.
                InitBRBatchSerial = "fail";
                throw;
            }
            finally
            {
                //none
            }

            return InitBRBatchSerial;
        }

        /// <summary>
        /// 取得資料表中的所有字段，如果失敗或沒有返回*
        /// 按COLUMNORDER字段順序返回
        /// </summary>
        /// <param name="conection">database connection</param>
        /// <param name="tableName">table name</param>
        /// <returns>columns</returns>
        /// <remarks></remarks>
        public static string GetColumnsStringInOrder(IDbConnection conection, string tableName)
        {
            // Returned as "*" when the table has no ordered columns in TBLSYSTABLEDESC, so the
            // result can always be dropped into a SELECT list.
            string flds = "*";
            StringBuilder sb = new StringBuilder();
            // Only rows with DATATYPE 0 are read; the table name is upper-cased and quote-doubled
            // before being embedded in the text.
            string cmdText = "select COLUMNNAME from TBLSYSTABLEDESC where COLUMNORDER is not null and TABLENAME = '" + ChkSingleQuation(Strings.UCase(tableName)) + "' and DATATYPE = 0 order by COLUMNORDER asc";

            using (IDbCommand cmm = CreateCommand(cmdText, conection))
            {
                using (IDataReader idr = cmm.ExecuteReader())
                {
                    // If no column has an order the method returns "*" at once and the unordered
                    // query below never runs, even if unordered columns exist.
                    if (!idr.Read())
                    {
                        return flds;
                    }
                    else
                    {
                        do
                        {
                            // Each name gets a leading comma; the extra comma in front of the
                            // first name is trimmed at the end.
                            sb.AppendFormat(",{0}", idr["COLUMNNAME"].ToString());
                        }
                        while (idr.Read());
                    }
                }

                // Columns without COLUMNORDER follow the ordered ones, in whatever order the
                // database returns them. Example: A with order 1, B with order 2 and C without
                // order yields "A,B,C".
                cmdText = "select COLUMNNAME from TBLSYSTABLEDESC where COLUMNORDER is null and TABLENAME = '" + ChkSingleQuation(Strings.UCase(tableName)) + "' and DATATYPE = 0";
                // The command object is reused with new text; the first reader has already been
                // disposed by its using block.
                cmm.CommandText = cmdText;
                using (IDataReader idr = cmm.ExecuteReader())
                {
                    while (idr.Read())
                    {
                        sb.AppendFormat(",{0}", idr["COLUMNNAME"].ToString());
                    }
                    flds = sb.ToString();
                }

                char[] chars = { ',' };
                // TrimStart drops the leading comma that AppendFormat left in front of the first
                // name.
                flds = flds.TrimStart(chars);
            }

            return flds;
        }

        #endregion Public - Database 基礎方法

        #region Public - Database Connection

        /// <summary>
        /// Create a database connection by connection string in App.config
        /// </summary>
        /// <param name="strConnectionString"> The connection string set in App.config will be used if the parameter is null </param>
        /// <returns>IDbConnection</returns>
        /// <remarks>Multi-database support (Microsoft SQL & Oracle)</remarks>
        public static IDbConnection CreateConnection(string strConnectionString = null)
        {
            // The empty key selects the unprefixed DatabaseType and ConnectionString settings.
            return CreateConnection_Key("", strConnectionString);
        }

        /// <summary>
        /// Create a database connection by connectionString & dbtype in App.config
        /// </summary>
        /// <param name="strConnectionString"></param>
        /// <param name="dbtype"></param>
        /// <returns>IDbConnection</returns>
        /// <remarks>Multi-database support (Microsoft SQL & Oracle)</remarks>
        public static IDbConnection CreateConnection_None(string strConnectionString, string dbtype)
        {
            IDbConnection cnnTemp;

            try
            {
                // Only "oracle" and "mssql" produce a connection object; any other dbtype throws
                // 0000-200015 before the connection string is touched.
                cnnTemp = funNewDbConntion(dbtype);

                // For SQL Server, trailing whitespace and a trailing double quote are trimmed
                // before MultipleActiveResultSets=True is appended, letting several readers stay
                // open on one connection. Example: Server=x;Database=y" becomes
                // Server=x;Database=y;MultipleActiveResultSets=True;.
                if (dbtype == "mssql") strConnectionString = strConnectionString.TrimEnd().TrimEnd('"') + ";MultipleActiveResultSets=True;";

                // The string passes through AppSettings.GetConnectionString_LOB before use; every
                // connection string opened in this class goes through this call.
                strConnectionString = AppSettings.GetConnectionString_LOB(strConnectionString);

                cnnTemp.ConnectionString = strConnectionString;
                // The connection is returned open; the caller owns it and must close it, for
                // instance through CloseConnection.
                cnnTemp.Open();
            }
            catch (Exception ex)
            {
                throw;
            }

            return cnnTemp;
        }

        /// <summary>
        /// CreateConnection_ERP
        /// </summary>
        /// <param name="strConnectionString"> The ERP connection string set in App.config will be used if the parameter is null </param>
        public static IDbConnection CreateConnection_ERP(string strConnectionString = null)
        {
            // Reads the ERP-prefixed type and connection settings when no string is passed.
            return CreateConnection_Key("ERP", strConnectionString);
        }

        /// <summary>
        /// CreateConnection_Report
        /// </summary>
        /// <param name="strConnectionString">The report connection string set in App.config will be used if the parameter is null</param>
        /// <returns></returns>
        public static IDbConnection CreateConnection_Report(string strConnectionString = null)
        {
            // Reads the Report-prefixed type and connection settings when no string is passed.
            return CreateConnection_Key("Report", strConnectionString);
        }

        /// <summary>
        /// CreateConnection_Key
        /// </summary>
        /// <param name="key"></param>
        /// <param name="strConnectionString">The key connection string set in App.config will be used if the parameter is null</param>
        /// <returns></returns>
        public static IDbConnection CreateConnection_Key(string key, string strConnectionString = null)
        {
            IDbConnection cnnTemp;
            string strDataBaseType = null;

            try
            {
                // The database type is always read from configuration under the key, even when a
                // connection string is passed in, so an explicit string must belong to that
                // configured database type.
                strDataBaseType = funGetDataBaseType(key);

                // The literal "Null" counts as a missing string, matching the "Null" defaults used
                // by other methods in this class.
                if (string.IsNullOrEmpty(strConnectionString) || strConnectionString == "Null") strConnectionString = funGetConnectionString(key);

                cnnTemp = CreateConnection_None(strConnectionString, strDataBaseType);
                return cnnTemp;
            }
            catch (Exception ex) { throw; }
        }

        #endregion Public - Database Connection

        #region CreateCommand
        /// <summary>
        /// 建立database執行指令，同時自動assign CommandTimeout by config
        /// </summary>
        /// <param name="strSQL"></param>
        /// <param name="cnnTemp"></param>
        /// <param name="timeout"></param>
        /// <returns>IDbCommand</returns>
        /// <remarks></remarks>
        public static IDbCommand CreateCommand(string strSQL = null, IDbConnection cnnTemp = null, int timeout = -999)
        {
            IDbCommand cmmTemp;
            AppSettings appSettings = null;
            string strDatabaseType = null;
            try
            {
                // The provider is chosen from the connection's runtime type. For Oracle, an
                // initial fetch size of -1 for LONG and LOB columns makes the provider fetch those
                // values whole with each row.
                if (cnnTemp is Oracle.ManagedDataAccess.Client.OracleConnection)
                {
                    cmmTemp = new Oracle.ManagedDataAccess.Client.OracleCommand(strSQL, cnnTemp as Oracle.ManagedDataAccess.Client.OracleConnection);
                    (cmmTemp as Oracle.ManagedDataAccess.Client.OracleCommand).InitialLONGFetchSize = -1;
                    (cmmTemp as Oracle.ManagedDataAccess.Client.OracleCommand).InitialLOBFetchSize = -1;
                }
                else if (cnnTemp is SqlConnection)
                    cmmTemp = new SqlCommand(strSQL, cnnTemp as SqlConnection);
                else if (cnnTemp is OleDbConnection)
                    cmmTemp = new OleDbCommand(strSQL, cnnTemp as OleDbConnection);
                else
                {
                    // With a null connection or an unrecognized type, the configured default
                    // database type decides the command class. The as-cast then yields null,
                    // giving a command with no connection that the caller must attach before
                    // executing.
                    appSettings = new AppSettings();
                    strDatabaseType = appSettings.GetDataBaseType();
                    if (strDatabaseType == "oracle")
                    {
                        cmmTemp = new Oracle.ManagedDataAccess.Client.OracleCommand(strSQL, cnnTemp as Oracle.ManagedDataAccess.Client.OracleConnection);
                        (cmmTemp as Oracle.ManagedDataAccess.Client.OracleCommand).InitialLONGFetchSize = -1;
                        (cmmTemp as Oracle.ManagedDataAccess.Client.OracleCommand).InitialLOBFetchSize = -1;
                    }
                    else if (strDatabaseType == "mssql")
                        cmmTemp = new SqlCommand(strSQL, cnnTemp as SqlConnection);
                    else
                        throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");
                }
                // Timeout comes from the DbCommandTimeout setting or 30 seconds; -999 is the
                // sentinel for keeping that value, and any other timeout argument overrides it.
                cmmTemp.CommandTimeout = funGetDbCommandTimeout();
                if (timeout != -999) cmmTemp.CommandTimeout = timeout; // 傳入值為 -999 則套用 TIMEOUT 設定
            }
            catch (Exception ex)
            {
                throw;
            }

            return cmmTemp;
        }
        #endregion

        #region 用來key值新增的
        public static void AddCommandParameter(IDbCommand cmdTemp, string name, object value)
        {
            try
            {
                // A null command is rejected with a plain Exception before any provider-specific
                // call.
                if (cmdTemp == null)
                    throw new Exception("cmdTemp is null");

                // Each provider's own add call is used; a command of any other type gets no
                // parameter and raises no error. The name is passed through unchanged, so any ':'
                // or '@' prefix is the caller's choice.
                if (cmdTemp is Oracle.ManagedDataAccess.Client.OracleCommand)
                    (cmdTemp as Oracle.ManagedDataAccess.Client.OracleCommand).Parameters.Add(name, value);
                else if (cmdTemp is SqlCommand)
                    (cmdTemp as SqlCommand).Parameters.AddWithValue(name, value);
                else if (cmdTemp is OleDbCommand)
                    (cmdTemp as OleDbCommand).Parameters.AddWithValue(name, value);

            }
            catch (Exception ex)
            {
                throw;
            }
        }

        public static void AddCommandParameter(IDbCommand cmdTemp, clsDbParameter parameter)
        {
            try
            {
                // Unpacks clsDbParameter into Name and Value and defers to the overload above.
                AddCommandParameter(cmdTemp, parameter.Name, parameter.Value);
            }
            catch (Exception ex)
            {
                throw;
            }
        }
        #endregion

        #region DataAdapter 方法
        /// <summary>
        /// CreateDataAdapter
        /// </summary>
        /// <param name="selectCommand"></param>
        /// <returns>IDbDataAdapter</returns>
        private static IDbDataAdapter CreateDataAdapter(IDbCommand selectCommand)
        {
            IDbDataAdapter adpTemp = null;
            string strDatabaseType = null;

            try
            {
                // The adapter class follows the command's runtime type; every Fill in this class
                // goes through here, so a command of an unknown provider fails with 0000-200015.
                if (selectCommand is Oracle.ManagedDataAccess.Client.OracleCommand)
                    adpTemp = new Oracle.ManagedDataAccess.Client.OracleDataAdapter(selectCommand as Oracle.ManagedDataAccess.Client.OracleCommand);
                else if (selectCommand is SqlCommand)
                    adpTemp = new SqlDataAdapter(selectCommand as SqlCommand);
                else if (selectCommand is OleDbCommand)
                    adpTemp = new OleDbDataAdapter(selectCommand as OleDbCommand);
                else
                    throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");

                return adpTemp;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Close a database connection.
        /// </summary>
        /// <param name="cnnKernal"></param>
        public static void CloseConnection(IDbConnection cnnKernal)
        {
            try
            {
                // Null is ignored, so finally blocks can call this whether or not a connection was
                // ever opened; Close then Dispose releases it.
                if (cnnKernal != null)
                {
                    cnnKernal.Close();
                    cnnKernal.Dispose();
                }
            }
            catch (Exception ex)
            {
                throw;
            }
        }
        #endregion DataAdapter 方法

        #region GetSchema

        /// <summary>
        /// 取得結構化定義，必須以Connection 方式執行
        /// </summary>
        /// <param name="cnnTemp"></param>
        /// <param name="collectionName"></param>
        /// <param name="restrictionsArray">customGUID or null<page></page></param>
        /// <returns>DataTable</returns>
        /// <remarks></remarks>
        public static DataTable GetSchema(IDbConnection cnnTemp, string collectionName = null, string[] restrictionsArray = null)
        {
            DataTable dt = null;

            try
            {
                // Restrictions go straight to the provider for SQL Server and Oracle; within each
                // branch the overload is chosen by which arguments are null, and restrictions are
                // ignored when collectionName is null.
                if (cnnTemp is SqlConnection)
                {
                    if (collectionName == null)
                        dt = (cnnTemp as SqlConnection).GetSchema();
                    else if (collectionName != null && restrictionsArray == null)
                        dt = (cnnTemp as SqlConnection).GetSchema(collectionName);
                    else
                        dt = (cnnTemp as SqlConnection).GetSchema(collectionName, restrictionsArray);
                }
                else if (cnnTemp is Oracle.ManagedDataAccess.Client.OracleConnection)
                {
                    if (collectionName == null)
                        dt = (cnnTemp as Oracle.ManagedDataAccess.Client.OracleConnection).GetSchema();
                    else if (collectionName != null && restrictionsArray == null)
                        dt = (cnnTemp as Oracle.ManagedDataAccess.Client.OracleConnection).GetSchema(collectionName);
                    else
                        dt = (cnnTemp as Oracle.ManagedDataAccess.Client.OracleConnection).GetSchema(collectionName, restrictionsArray);
                }
                else if (cnnTemp is OleDbConnection)
                {
                    // OleDb has no name-based schema call here, so both arguments are required and
                    // only "Tables", "Columns" and "Views" are mapped to schema GUIDs; any other
                    // name throws.
                    if (collectionName == null) throw new Exception("collectionName is null");
                    if (restrictionsArray == null) throw new Exception("restrictionsArray is null");

                    // Strings are copied into an object array because GetOleDbSchemaTable takes
                    // object restrictions; null entries stay null and mean no filter on that slot.
                    object[] restrictions = new object[restrictionsArray.Length];
                    for (int i = 0; i < restrictionsArray.Length; i++) restrictions[i] = restrictionsArray[i];
                    Guid schemaGuid;
                    switch (collectionName)
                    {
                        case "Tables":
                            schemaGuid = OleDbSchemaGuid.Tables;
                            break;
                        case "Columns":
                            schemaGuid = OleDbSchemaGuid.Columns;
                            break;
                        case "Views":
                            schemaGuid = OleDbSchemaGuid.Views;
                            break;
                        default:
                            throw new Exception(string.Format("collectionName not supper \"{0}\"", collectionName));
                    }

                    dt = (cnnTemp as OleDbConnection).GetOleDbSchemaTable(schemaGuid, restrictions);
                }
                else throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");

                // Every result passes through the same renaming, so callers see TABLE_CATALOG,
                // TABLE_TYPE, DATA_TYPE and a boolean IS_NULLABLE whichever provider produced it.
                funGetSchemaChangeColumnName(dt);
                return dt;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// GetSchema - Tables
        /// </summary>
        /// <param name="cnnTemp"></param>
        /// <param name="owner"> Oracle => Owner / SQL Server => TABLE_QUALIFIER </param>
        /// <param name="tableName"></param>
        /// <param name="tableType"></param>
        /// <returns>DataTable</returns>
        public static DataTable GetSchema_Tables(IDbConnection cnnTemp, string owner = null, string tableName = null, string tableType = null)
        {
            string[] restrictionsArray = null;

            // Builds the restriction array in the slot order each provider expects for Tables.
            // Oracle takes owner then table, with the table upper-cased since Oracle stores
            // unquoted names in upper case; SQL Server takes catalog, schema, table, type, and
            // owner goes in the catalog slot.
            if (cnnTemp is Oracle.ManagedDataAccess.Client.OracleConnection)
                restrictionsArray = new string[] { owner, tableName == null ? tableName : tableName.ToUpper() };
            else if (cnnTemp is SqlConnection)
                restrictionsArray = new string[] { owner, null, tableName, tableType };
            else if (cnnTemp is OleDbConnection)
            {
                string connstr = cnnTemp.ConnectionString;
                bool isNewStyle = true;
                // The SQLOLEDB check is a case-sensitive substring test; any other OleDb provider
                // uses the catalog, schema, name, type layout with upper-cased name and type.
                if (connstr.Contains("Provider=SQLOLEDB"))
                    isNewStyle = false;

                if (isNewStyle)
                {
                    //OleDbSchemaGuid.Tables restrictions
                    //TABLE_CATALOG = null, TABLE_SCHEMA = owner, TABLE_NAME = tableName, TABLE_TYPE = tableType
                    restrictionsArray = new string[] { null, owner, tableName == null ? tableName : tableName.ToUpper(), tableType == null ? tableType : tableType.ToUpper() };
                }
                else
                {
                    //OleDbSchemaGuid.Tables_Info restrictions
                    //TABLE_CATALOG = Owner => TABLE_QUALIFIER, TABLE_SCHEMA = null, TABLE_NAME = tableName, TABLE_TYPE = tableType
                    restrictionsArray = new string[] { owner, null, tableName, tableType };
                }
            }
            else throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");

            // Unsupported connection types have already thrown, so GetSchema always receives a
            // non-null array here.
            return GetSchema(cnnTemp, "Tables", restrictionsArray);
        }

        /// <summary>
        /// GetSchema - Columns
        /// </summary>
        /// <param name="cnnTemp"></param>
        /// <param name="owner"> Oracle => Owner / SQL Server => TABLE_QUALIFIER </param>
        /// <param name="tableName"></param>
        /// <param name="columnName"></param>
        public static DataTable GetSchema_Columns(IDbConnection cnnTemp, string owner = null, string tableName = null, string columnName = null)
        {
            string[] restrictionsArray = null;

            // Same slot logic as GetSchema_Tables with the column name last. Example on Oracle:
            // owner "MES", table "lot", column "qty" becomes { "MES", "LOT", "QTY" }; owner is
            // passed as given, not upper-cased.
            if (cnnTemp is Oracle.ManagedDataAccess.Client.OracleConnection)
                restrictionsArray = new string[] { owner, tableName == null ? tableName : tableName.ToUpper(), columnName == null ? columnName : columnName.ToUpper() };
            else if (cnnTemp is SqlConnection)
                restrictionsArray = new string[] { owner, null, tableName, columnName };
            else if (cnnTemp is OleDbConnection)
            {
                string connstr = cnnTemp.ConnectionString;
                bool isNewStyle = true;
                if (connstr.Contains("Provider=SQLOLEDB"))
                    isNewStyle = false;

                if (isNewStyle)
                    restrictionsArray = new string[] { null, owner, tableName == null ? tableName : tableName.ToUpper(), columnName == null ? columnName : columnName.ToUpper() };
                else
                    restrictionsArray = new string[] { owner, null, tableName, columnName };
            }
            else throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");

            return GetSchema(cnnTemp, "Columns", restrictionsArray);
        }

        public static DataTable GetSchema_Views(IDbConnection cnnTemp, string owner = null, string viewName = null)
        {
            string[] restrictionsArray = null;

            // Views follow the same pattern; the view name is upper-cased for Oracle and for OleDb
            // providers other than SQLOLEDB only.
            if (cnnTemp is Oracle.ManagedDataAccess.Client.OracleConnection)
                restrictionsArray = new string[] { owner, viewName == null ? viewName : viewName.ToUpper() };
            else if (cnnTemp is SqlConnection)
                restrictionsArray = new string[] { owner, null, viewName };
            else if (cnnTemp is OleDbConnection)
            {
                string connstr = cnnTemp.ConnectionString;
                bool isNewStyle = true;
                if (connstr.Contains("Provider=SQLOLEDB"))
                    isNewStyle = false;

                if (isNewStyle)
                    restrictionsArray = new string[] { null, owner, viewName == null ? viewName : viewName.ToUpper() };
                else
                    restrictionsArray = new string[] { owner, null, viewName };
            }
            else throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");

            return GetSchema(cnnTemp, "Views", restrictionsArray);
        }

        /// <summary>
        /// GetSchema - PrimaryKey Columns
        /// </summary>
        /// <param name="cnnTemp"></param>
        /// <param name="owner"></param>
        /// <param name="tableName"></param>
        public static DataTable GetSchema_PrimaryKeyColumn(IDbConnection cnnTemp, string owner = null, string tableName = null)
        {
            DataTable dt = new DataTable();

            string strSQL = "";
            try
            {
                // Key columns come from a hand-written catalog query instead of GetSchema. Oracle
                // joins all_constraints to all_cons_columns on owner and constraint name, filtered
                // to constraint_type 'P'; SQL Server reads INFORMATION_SCHEMA.KEY_COLUMN_USAGE
                // with CONSTRAINT_CATALOG aliased as OWNER.
                if (cnnTemp is Oracle.ManagedDataAccess.Client.OracleConnection)
                {
                    strSQL = @"
SELECT A.Owner,A.Constraint_Name,A.Table_Name,B.Column_Name 
FROM all_constraints A 
LEFT JOIN all_cons_columns B ON A.OWNER = B.OWNER And A.Constraint_Name = B.Constraint_Name 
WHERE A.constraint_type = 'P' ";
                    // Filters are appended only for non-null arguments; Oracle values are
                    // upper-cased and quote-doubled, so owner "mes" matches "MES".
                    if (owner != null) strSQL += string.Format(" And A.Owner='{0}' ", ChkSingleQuation(owner.ToUpper()));
                    if (tableName != null) strSQL += string.Format(" And A.Table_Name='{0}' ", ChkSingleQuation(tableName.ToUpper()));
                }
                else if (cnnTemp is SqlConnection)
                {
                    strSQL = @"
SELECT A.CONSTRAINT_CATALOG as OWNER,A.CONSTRAINT_NAME,A.TABLE_NAME,A.COLUMN_NAME 
FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE A 
WHERE 1=1 ";
                    // SQL Server values keep their case and are only quote-doubled; matching then
                    // follows the server's collation.
                    if (owner != null) strSQL += string.Format(" And A.CONSTRAINT_CATALOG='{0}' ", ChkSingleQuation(owner));
                    if (tableName != null) strSQL += string.Format(" And A.TABLE_NAME='{0}' ", ChkSingleQuation(tableName));
                }
                else if (cnnTemp is OleDbConnection)
                    throw new iMESException.MESException("0000-200015", "Not support OleDb");

                // The query runs through ExecuteSQLQuery_Adapter, so it is logged and may be
                // rewritten by SQLCommandTuning when query tuning is enabled in configuration.
                ExecuteSQLQuery_Adapter(strSQL, dt, cnnTemp);
            }
            catch (Exception ex)
            {
                throw;
            }

            return dt;
        }

        #endregion GetSchema

        /// <summary>
        /// CreateConnectionStringBuilder
        /// </summary>
        /// <param name="connectionString"></param>
        /// <returns>DbConnectionStringBuilder</returns>
        public static DbConnectionStringBuilder CreateConnectionStringBuilder(string connectionString)
        {
            AppSettings appSettings = null;
            string strDatabaseType = null;
            try
            {
                appSettings = new AppSettings();
                strDatabaseType = appSettings.GetDataBaseType();

                // The builder class follows the configured default database type, not anything in
                // the string; the string first goes through GetConnectionString_LOB, as when
                // connections are opened.
                if (strDatabaseType == "oracle")
                    return new OracleConnectionStringBuilder(AppSettings.GetConnectionString_LOB(connectionString));
                else if (strDatabaseType == "mssql")
                    return new SqlConnectionStringBuilder(AppSettings.GetConnectionString_LOB(connectionString));
                else
                    throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");
            }
            catch (Exception ex)
            {
                throw;
            }

        }

        #region 字串輔助Function

        /// <summary>
        /// Description:
        /// <br />HIGH[Medium High] 高流程主機為　1, 低流程主機為　4... 等，為方便批次號產生；特設計此函數來做運算 ;
        /// <br />UAP共用函式: UFun10_36。
        /// </summary>
        /// <param name="OrgValue">OrgValue</param>
        public static string Tran10_36(long OrgValue)
        {
            string varReturn = "";
            try
            {
                // Repeated division by 36 builds digits from least to most significant, each
                // prepended. Remainders 0 to 9 become digits and 10 to 35 become letters through
                // Chr(n + 55), so 10 is 'A' and 35 is 'Z'. Example: 1295 = 35 x 36 + 35 gives
                // "ZZ"; 36 gives "10".
                do
                {
                    int tmpNumber = (int)(OrgValue % 36);  // 餘數
                    // 當 tmpNumber 介於 0 ～ 9 時，可直接轉成文字
                    if (tmpNumber > 9)
                    {
                        varReturn = Microsoft.VisualBasic.Strings.Chr(tmpNumber + 55).ToString() + varReturn;
                    }
                    else
                    {
                        varReturn = tmpNumber.ToString() + varReturn;
                    }
                    // The do-while guarantees one pass, so zero converts to "0" rather than an
                    // empty string.
                    OrgValue = OrgValue / 36;  //商數
                } while (!(OrgValue == 0));  // 一直除到商數為 0
            }
            catch (Exception ex)
            {
                varReturn = "";
                throw;
            }

            return varReturn;
        }

        /// <summary>
        /// tran36_10 36進位轉10進位
        /// </summary>
        /// <param name="OrgValue"></param>
        /// <returns></returns>
        public static string Tran36_10(string OrgValue)
        {
            // Accumulates in an unsigned 64-bit value and returns its decimal text, or an empty
            // string if any step throws.
            ulong lngRet = 0;
            try
            {
                OrgValue = Strings.Trim(OrgValue);
                ulong temp;
                // Spaces around the input are trimmed; i counts positions from the right, so the
                // character at 1-based position Length - i carries weight 36 to the power i.
                for (int i = 0; i <= OrgValue.Length - 1; i++)
                {
                    // 若為數字則直接轉換
                    if (Information.IsNumeric(Strings.Mid(OrgValue, OrgValue.Length - i, 1)))
                    {
                        // Digit characters keep their numeric value; any other character is taken
                        // as its character code minus 55, mapping 'A' (65) to 10 and 'Z' (90) to
                        // 35.
                        temp = (ulong)Conversion.Val(Strings.Mid(OrgValue, OrgValue.Length - i, 1));
                    }
                    else
                    {
                        // 若為英文轉成相對應的ASCii碼
                        temp = (ulong)Strings.Asc(Strings.Mid(OrgValue, OrgValue.Length - i, 1)) - 55;
                    }
                    // The weight is applied by repeated multiplication: i = 0 multiplies not at
                    // all, i = 2 multiplies by 36 twice. Example: "1Z" is 1 x 36 + 35 = 71.
                    for (int j = 1; j <= i; j++)
                    {
                        // 若為第一碼，則第一碼乘 1 ，之後每增加１位數，則乘上 36
                        temp *= 36;
                    }
                    lngRet += temp;
                }
            }
            catch (Exception ex)
            {
                return "";
            }

            return lngRet.ToString();
        }

        /// <summary>
        /// UFCTran10_34: 將10進位數值轉成34進位, 用於手機條碼號碼之最後編碼
        /// 取消大寫 I 與 O
        /// </summary>
        /// <param name="OrgValue"></param>
        /// <returns>34進位</returns>
        public static string Tran10_34(long OrgValue)
        {
            string varReturn = "";
            try
            {
                // Base 34 uses the digits 0-9 and the letters A-Z without 'I' and 'O', one
                // character per remainder, most significant first, with at least one character for
                // zero.
                do
                {
                    int tmpNumber = (int)(OrgValue % 34); // 餘數
                    // 當 tmpNumber 介於 0 ～ 9 時，可直接轉成文字
                    if (tmpNumber < 10)
                    {
                        varReturn = tmpNumber.ToString() + varReturn;
                    }
                    else if (tmpNumber > 9 && tmpNumber < 18)
                    {
                        varReturn = Microsoft.VisualBasic.Strings.Chr(tmpNumber + 55).ToString() + varReturn;
                    }
                    else if (tmpNumber > 17 && tmpNumber < 23)
                    {
                        varReturn = Microsoft.VisualBasic.Strings.Chr(tmpNumber + 56).ToString() + varReturn;
                    }
                    else
                    {
                        varReturn = Microsoft.VisualBasic.Strings.Chr(tmpNumber + 57).ToString() + varReturn;
                    }
                    OrgValue = OrgValue / 34; //商數
                } while (!(OrgValue == 0)); // 一直除到商數為 0
            }
            catch (Exception ex)
            {
                varReturn = "";
                throw;
            }

            return varReturn;
        }

        /// <summary>
        /// Tran10_16 10進位轉16進位
        /// </summary>
        /// <param name="OrgValue"></param>
        /// <returns>16進位</returns>
        public static string Tran10_16(long OrgValue)
        {
            string varReturn = "";
            try
            {
                // Same division scheme as Tran10_36 with base 16 and uppercase letters for 10-15.
                // Example: 255 gives "FF", 4096 gives "1000", 0 gives "0".
                do
                {
                    int tmpNumber = (int)(OrgValue % 16); // 餘數
                    // 當 tmpNumber 介於 0 ～ 9 時，可直接轉成文字
                    if (tmpNumber < 10)
                    {
                        varReturn = tmpNumber.ToString() + varReturn;
                    }
                    else
                    {
                        varReturn = Microsoft.VisualBasic.Strings.Chr(tmpNumber + 55).ToString() + varReturn;
                    }
                    OrgValue = OrgValue / 16; //商數
                } while (!(OrgValue == 0)); // 一直除到商數為 0
            }
            catch (Exception ex)
            {
                varReturn = "";
                throw;
            }

            return varReturn;
        }

        #endregion 字串輔助Function

        #region SQL Tuning

        /// <summary>
        /// 將 Oracle 語法轉換為其他資料庫可執行的語法
        /// </summary>
        /// <param name="DatabaseType"></param>
        /// <param name="strSQLCommand"></param>
        /// <returns>轉換後的 SQL</returns>
        public static string SQLCommandTuning(string DatabaseType, ref string strSQLCommand)
        {
            try
            {
                // Oracle text is returned untouched and the ref argument is not modified. Only
                // "mssql", "msaccess" and "informix" are rewritten, all with the same SQL
                // Server-style rules; any other type falls through and returns the input
                // unchanged.
                if (DatabaseType == "oracle")
                    return strSQLCommand;

                if (DatabaseType == "mssql" || DatabaseType == "msaccess" || DatabaseType == "informix")
                {
                    int intStart, intComma, intEnd;
                    string strBefore, strAfter;
                    // Rewrites work on a copy; the ref argument is replaced only after all of them
                    // have run.
                    string strSQL = strSQLCommand;

                    // TO_DATE(value, format) => value
                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "TO_DATE", CompareMethod.Binary);
                    // Each pass finds the first TO_DATE case-insensitively, keeps the text between
                    // its parenthesis and the first comma, and drops everything through the first
                    // ')' after that comma. Example: "D > TO_DATE(:d, 'YYYYMMDD')" becomes "D >
                    // :d". The search restarts from the beginning, so repeated calls are all
                    // removed.
                    while (intStart > 0)
                    {
                        intComma = Strings.InStr(intStart, strSQL, ",", CompareMethod.Binary);
                        intEnd = Strings.InStr(intComma + 1, strSQL, ")", CompareMethod.Binary);
                        // intStart + 8 skips the eight characters "TO_DATE(" and the length ends
                        // just before the comma; Right keeps everything after the closing
                        // parenthesis.
                        strSQL = Strings.Left(strSQL, intStart - 1) + Strings.Mid(strSQL, intStart + 8, intComma - intStart - 8) + Strings.Right(strSQL, Strings.Len(strSQL) - intEnd);
                        intStart = Strings.InStr(1, Strings.UCase(strSQL), "TO_DATE", CompareMethod.Binary);
                    }

                    // TO_CHAR(value, format) => value
                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "TO_CHAR", CompareMethod.Binary);
                    // TO_CHAR is stripped the same way; its name plus parenthesis is also eight
                    // characters, so the same offsets apply.
                    while (intStart > 0)
                    {
                        intComma = Strings.InStr(intStart, strSQL, ",", CompareMethod.Binary);
                        intEnd = Strings.InStr(intComma + 1, strSQL, ")", CompareMethod.Binary);
                        strSQL = Strings.Left(strSQL, intStart - 1) + Strings.Mid(strSQL, intStart + 8, intComma - intStart - 8) + Strings.Right(strSQL, Strings.Len(strSQL) - intEnd);
                        intStart = Strings.InStr(1, Strings.UCase(strSQL), "TO_CHAR", CompareMethod.Binary);
                    }

                    // Function names are swapped with a case-insensitive Replace over the whole
                    // text: NVL( to ISNULL(, LENGTH( to LEN(, SUBSTR( to SUBSTRING(.
                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "NVL(", CompareMethod.Binary);
                    if (intStart > 0) strSQL = Strings.Replace(strSQL, "NVL(", "ISNULL(", 1, -1, CompareMethod.Text);

                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "LENGTH(", CompareMethod.Binary);
                    if (intStart > 0) strSQL = Strings.Replace(strSQL, "LENGTH(", "LEN(", 1, -1, CompareMethod.Text);

                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "SUBSTR(", CompareMethod.Binary);
                    if (intStart > 0) strSQL = Strings.Replace(strSQL, "SUBSTR(", "SUBSTRING(", 1, -1, CompareMethod.Text);

                    // LINENO 為保留字，加上中括號
                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "LINENO", CompareMethod.Binary);
                    // LINENO is bracketed only when it stands alone, preceded by a comma, space or
                    // '(' and followed by a comma, space, ')' or the end of the text. Example:
                    // "SELECT LINENO, X" becomes "SELECT [LINENO], X", while "MYLINENO" is left
                    // alone.
                    while (intStart > 0)
                    {
                        strBefore = Strings.Mid(strSQL, intStart - 1, 1);
                        strAfter = Strings.Mid(strSQL, intStart + 6, 1);
                        if ((strBefore == "," || strBefore == " " || strBefore == "(") && (strAfter == "," || strAfter == " " || strAfter == ")" || strAfter == ""))
                            strSQL = Strings.Left(strSQL, intStart - 1) + "[" + Strings.Mid(strSQL, intStart, 6) + "]" + Strings.Right(strSQL, Strings.Len(strSQL) - intStart - 5);
                        // The next search starts six characters past the match; after bracketing
                        // that lands inside the renamed token, so the same LINENO is not found
                        // again.
                        intStart = Strings.InStr(intStart + 6, Strings.UCase(strSQL), "LINENO", CompareMethod.Binary);
                    }

                    // Oracle's "FROM DUAL" clause is replaced by a space. Together with the
                    // SYSDATE rule below, "SELECT SYSDATE FROM DUAL" ends as a table-less "SELECT
                    // GETDATE()".
                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "FROM DUAL", CompareMethod.Binary);
                    if (intStart > 0) strSQL = Strings.Replace(strSQL, "FROM DUAL", " ", 1, -1, CompareMethod.Text);

                    // ALTER TABLE ... ADD
                    if (Strings.InStr(1, Strings.UCase(strSQL), "ALTER", CompareMethod.Binary) > 0
                        && Strings.InStr(1, Strings.UCase(strSQL), "TABLE", CompareMethod.Binary) > 0
                        && Strings.InStr(1, Strings.UCase(strSQL), "ADD", CompareMethod.Binary) > 0)
                    {
                        // Inside a statement containing ALTER, TABLE and ADD anywhere in its text,
                        // VARCHAR2 becomes NVARCHAR.
                        if (Strings.InStr(1, Strings.UCase(strSQL), "VARCHAR2", CompareMethod.Binary) > 0)
                            strSQL = Strings.Replace(strSQL, "VARCHAR2", "NVARCHAR", 1, -1, CompareMethod.Text);

                        // NUMBER( is detected with spaces removed, so "NUMBER (10)" counts too;
                        // only the text from the last NUMBER onward is rewritten to DECIMAL, with
                        // a case-sensitive Replace.
                        if (Strings.InStr(1, Strings.UCase(strSQL.Replace(" ", "")), "NUMBER(", CompareMethod.Binary) > 0)
                        {
                            intStart = Strings.InStrRev(Strings.UCase(strSQL), "NUMBER", -1, CompareMethod.Binary);
                            strSQL = Strings.Mid(strSQL, 1, intStart - 1) + Strings.Mid(strSQL, intStart).Replace("NUMBER", "DECIMAL");
                        }

                        // If everything after the first ADD is wrapped in one pair of parentheses
                        // they are removed: "ALTER TABLE T ADD (C NVARCHAR(10))" becomes "ALTER
                        // TABLE T ADD C NVARCHAR(10)".
                        intStart = Strings.InStr(1, Strings.UCase(strSQL), "ADD", CompareMethod.Binary);
                        strBefore = Strings.Mid(strSQL, intStart + 3);
                        if (Strings.Left(strBefore.Trim(), 1) == "(" && Strings.Right(strBefore.Trim(), 1) == ")")
                        {
                            strBefore = Strings.Mid(strBefore.Trim(), 2, Strings.Len(strBefore.Trim()) - 2);
                            strSQL = Strings.Mid(strSQL, 1, intStart + 2) + " " + strBefore;
                        }
                    }

                    // SYSDATE becomes GETDATE() last, after the FROM DUAL removal.
                    intStart = Strings.InStr(1, Strings.UCase(strSQL), "SYSDATE", CompareMethod.Binary);
                    if (intStart > 0) strSQL = Strings.Replace(strSQL, "SYSDATE", "GETDATE()", 1, -1, CompareMethod.Text);

                    // The ref argument receives the rewritten text as well as the return value, so
                    // a field or array element passed by ref is changed in place.
                    strSQLCommand = strSQL;
                    return strSQL;
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return strSQLCommand;
        }

        #endregion SQL Tuning

        #region SQLContent

        /// <summary>
        /// 加入一筆 SQL 到 SQLContents
        /// </summary>
        public static bool funAddSQLContent(Dictionary<uint, _SQLContent> SQLContents, ref uint SQLIndex, string SQLStmt, int intChkRowCnt = -1)
        {
            // Appends one statement without parameters under key SQLIndex and advances the
            // caller's counter. ChkRows -1 means no expected count. Dictionary.Add throws on a key
            // already present, so the counter must only move forward. Example: SQLIndex 4 stores
            // key 4 and leaves SQLIndex at 5.
            bool varReturn = false;
            try
            {
                _SQLContent content;
                content = default(_SQLContent);
                content.SQLBase.SQLIndex = SQLIndex;
                content.SQLBase.SQLStmt = SQLStmt;
                content.SQLBase.ChkRows = intChkRowCnt;
                content.SQLBase.HasParameter = false;
                SQLContents.Add(SQLIndex, content);
                SQLIndex = SQLIndex + 1;
                varReturn = true;
            }
            catch (Exception ex)
            {
                throw;
            }
            return varReturn;
        }

        /// <summary>
        /// 加入多筆 SQL 與檢查筆數到 SQLContents
        /// </summary>
        public static bool funAddSQLContent(Dictionary<uint, _SQLContent> SQLContents, ref uint SQLIndex, Collection colSQL, Collection colSQL_Rows)
        {
            bool varReturn = false;
            try
            {
                // Statements and expected counts are paired by 1-based position; colSQL_Rows needs
                // at least as many items as colSQL, each convertible to Int32. Keys run
                // consecutively from the incoming SQLIndex, so three statements from 0 take keys
                // 0, 1, 2 and leave SQLIndex at 3.
                for (int LoopCounter = 1; LoopCounter <= colSQL.Count; LoopCounter++)
                {
                    _SQLContent content;
                    content = default(_SQLContent);
                    string strSQL = colSQL[LoopCounter].ToString();
                    int intChkRows = Convert.ToInt32(colSQL_Rows[LoopCounter]);
                    content.SQLBase.SQLIndex = SQLIndex;
                    content.SQLBase.SQLStmt = strSQL;
                    content.SQLBase.ChkRows = intChkRows;
                    content.SQLBase.HasParameter = false;
                    SQLContents.Add(SQLIndex, content);
                    SQLIndex = SQLIndex + 1;
                }
                varReturn = true;
            }
            catch (Exception ex)
            {
                throw;
            }
            return varReturn;
        }

        /// <summary>
        /// 加入多筆 SQL 到 SQLContents
        /// </summary>
        public static bool funAddSQLContent(Dictionary<uint, _SQLContent> SQLContents, ref uint SQLIndex, Collection colSQL)
        {
            bool varReturn = false;
            try
            {
                // Same as the paired overload, but every entry gets ChkRows -1.
                for (int LoopCounter = 1; LoopCounter <= colSQL.Count; LoopCounter++)
                {
                    _SQLContent content;
                    content = default(_SQLContent);
                    string strSQL = colSQL[LoopCounter].ToString();
                    int intChkRows = -1;
                    content.SQLBase.SQLIndex = SQLIndex;
                    content.SQLBase.SQLStmt = strSQL;
                    content.SQLBase.ChkRows = intChkRows;
                    content.SQLBase.HasParameter = false;
                    SQLContents.Add(SQLIndex, content);
                    SQLIndex = SQLIndex + 1;
                }
                varReturn = true;
            }
            catch (Exception ex)
            {
                throw;
            }
            return varReturn;
        }

        /// <summary>
        /// 加入一筆帶參數的 SQL 到 SQLContents
        /// </summary>
        public static bool funAddSQLContent(Dictionary<uint, _SQLContent> SQLContents, ref uint SQLIndex, string SQLText, int CheckRowCount, bool HasParameter, Dictionary<string, string> ParameterNames
                                          , Dictionary<string, string[]> VarcharParameter = null, Dictionary<string, int[]> Int32Parameter = null, Dictionary<string, decimal[]> DecimalParameter = null
                                          , Dictionary<string, DateTime[]> DateTimeParameter = null, int ParaElementQty = -999)
        {
            // Forwards to pvtAddSQLContent with no Blob arrays.
            return pvtAddSQLContent(SQLContents, ref SQLIndex, SQLText, CheckRowCount, HasParameter, ParameterNames, VarcharParameter, Int32Parameter, DecimalParameter, DateTimeParameter, ParaElementQty, null);
        }

        /// <summary>
        /// 加入一筆帶參數(含 Blob)的 SQL 到 SQLContents
        /// </summary>
        public static bool funAddSQLContent_Parameter(Dictionary<uint, _SQLContent> SQLContents, ref uint SQLIndex, string SQLText, int CheckRowCount, bool HasParameter, Dictionary<string, string> ParameterNames
                                                    , int ParaElementQty = -999, Dictionary<string, string[]> VarcharParameter = null, Dictionary<string, int[]> Int32Parameter = null
                                                    , Dictionary<string, decimal[]> DecimalParameter = null, Dictionary<string, DateTime[]> DateTimeParameter = null, Dictionary<string, byte[][]> BlobParameter = null)
        {
            // Same as the overload above with ParaElementQty placed before the typed dictionaries
            // and with Blob arrays accepted.
            return pvtAddSQLContent(SQLContents, ref SQLIndex, SQLText, CheckRowCount, HasParameter, ParameterNames, VarcharParameter, Int32Parameter, DecimalParameter, DateTimeParameter, ParaElementQty, BlobParameter);
        }

        private static bool pvtAddSQLContent(Dictionary<uint, _SQLContent> SQLContents, ref uint SQLIndex, string SQLText, int CheckRowCount, bool HasParameter, Dictionary<string, string> ParameterNames
                                           , Dictionary<string, string[]> VarcharParameter = null, Dictionary<string, int[]> Int32Parameter = null, Dictionary<string, decimal[]> DecimalParameter = null
                                           , Dictionary<string, DateTime[]> DateTimeParameter = null, int ParaElementQty = -999, Dictionary<string, byte[][]> BlobParameter = null)
        {
            // Packs one statement with array-bound parameters for
            // funExecuteSQLNoneQuery_ArrayBinding. ParameterNames maps each name to a type tag
            // ("Varchar", "Int32", "Decimal", "DateTime", "Blob") that decides which dictionary
            // holds its values.
            bool varReturn = false;
            _SQLContent content;
            content = default(_SQLContent);
            try
            {
                content.SQLBase.SQLIndex = SQLIndex;
                content.SQLBase.SQLStmt = SQLText;
                content.SQLBase.ChkRows = CheckRowCount;
                content.SQLBase.HasParameter = HasParameter;
                content.SQLBase.ParameterNames = ParameterNames;
                content.SQLParameter.SQLIndex = SQLIndex;

                // The element count is taken from the first array of each non-null dictionary;
                // later dictionaries overwrite earlier ones in the order Varchar, Int32, Decimal,
                // DateTime, Blob, and an empty dictionary leaves it unchanged. Example: string
                // arrays of length 5 and nothing else give ParaElementQty 5.
                if (VarcharParameter != null)
                {
                    foreach (KeyValuePair<string, string[]> item in VarcharParameter)
                    {
                        content.SQLParameter.ParaElementQty = (uint)item.Value.Length;
                        break;
                    }
                    content.SQLParameter.VarcharParameter = VarcharParameter;
                }
                if (Int32Parameter != null)
                {
                    foreach (KeyValuePair<string, int[]> item in Int32Parameter)
                    {
                        content.SQLParameter.ParaElementQty = (uint)item.Value.Length;
                        break;
                    }
                    content.SQLParameter.intParameter = Int32Parameter;
                }
                if (DecimalParameter != null)
                {
                    foreach (KeyValuePair<string, decimal[]> item in DecimalParameter)
                    {
                        content.SQLParameter.ParaElementQty = (uint)item.Value.Length;
                        break;
                    }
                    content.SQLParameter.DecimalParameter = DecimalParameter;
                }
                if (DateTimeParameter != null)
                {
                    foreach (KeyValuePair<string, DateTime[]> item in DateTimeParameter)
                    {
                        content.SQLParameter.ParaElementQty = (uint)item.Value.Length;
                        break;
                    }
                    content.SQLParameter.DateTimeParameter = DateTimeParameter;
                }
                if (BlobParameter != null)
                {
                    foreach (KeyValuePair<string, byte[][]> item in BlobParameter)
                    {
                        content.SQLParameter.ParaElementQty = (uint)item.Value.Length;
                        break;
                    }
                    content.SQLParameter.BlobParameter = BlobParameter;
                }
                // An explicit ParaElementQty wins over every array length; -999 is the sentinel
                // for deriving it from the arrays.
                if (ParaElementQty != -999) content.SQLParameter.ParaElementQty = (uint)ParaElementQty;

                // Added only after every field is set, and SQLIndex advances only after a
                // successful Add, so a duplicate key leaves the counter where it was.
                SQLContents.Add(SQLIndex, content);
                SQLIndex = SQLIndex + 1;
                varReturn = true;
            }
            catch (Exception ex)
            {
                throw;
            }
            return varReturn;
        }

        #endregion SQLContent

        #region ExecuteSQLQuery

        /// <summary>
        /// Fills dt on the caller's open connection and returns the number of rows Fill added. The
        /// connection is left open; only the command and adapter created here are disposed.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataTable dt, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                // Frame 1 is the method that called this one; its type and name label the log
                // entries.
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                // Rewriting happens only when query tuning is enabled in configuration. An empty
                // databaseType falls back to the configured default, read from the unprefixed
                // DatabaseType key.
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand(strSQL, connection, timeout);
                adpTemp = CreateDataAdapter(cmmTemp);
                // The SQL is logged at Debug before Fill; on failure the same text is logged at
                // Fatal with the exception before rethrowing.
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                return (adpTemp as DbDataAdapter).Fill(dt);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
            }
        }

        /// <summary>
        /// Parameterized form: the command is created with empty text, parameters are added and
        /// their ':' or '@' prefixes in the SQL switched to the provider's style, and only then is
        /// CommandText set.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataTable dt, List<clsDbParameter> parameters, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand("", connection, timeout);
                strSQL = funAddParameters(cmmTemp, parameters, strSQL, databaseType);
                cmmTemp.CommandText = strSQL;
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                return (adpTemp as DbDataAdapter).Fill(dt);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
            }
        }

        /// <summary>
        /// Opens its own connection from connectionString and databaseType and closes it in
        /// finally, so nothing stays open afterwards. Tuning uses the passed databaseType directly.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataTable dt, string connectionString, string databaseType, int timeout = -999)
        {
            IDbConnection cnnTemp = null;
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                cnnTemp = CreateConnection_None(connectionString, databaseType);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(databaseType, ref strSQL);
                cmmTemp = CreateCommand(strSQL, cnnTemp, timeout);
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                return (adpTemp as DbDataAdapter).Fill(dt);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
                CloseConnection(cnnTemp);
            }
        }

        /// <summary>
        /// Own-connection form with parameters: opens a connection, binds through funAddParameters,
        /// fills dt, then disposes everything it created including the connection.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataTable dt, List<clsDbParameter> parameters, string connectionString, string databaseType, int timeout = -999)
        {
            IDbConnection cnnTemp = null;
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                cnnTemp = CreateConnection_None(connectionString, databaseType);
                cmmTemp = CreateCommand("", cnnTemp, timeout);
                strSQL = funAddParameters(cmmTemp, parameters, strSQL, databaseType);
                cmmTemp.CommandText = strSQL;
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                return (adpTemp as DbDataAdapter).Fill(dt);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
                CloseConnection(cnnTemp);
            }
        }

        /// <summary>
        /// DataSet form: an empty tableName uses Fill(ds), which names the new table with the
        /// adapter's default name "Table"; otherwise rows go to the named table, created if absent.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataSet ds, string tableName, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand(strSQL, connection, timeout);
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                if (string.IsNullOrEmpty(tableName)) return (adpTemp as DbDataAdapter).Fill(ds);
                return (adpTemp as DbDataAdapter).Fill(ds, tableName);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
            }
        }

        /// <summary>
        /// Parameterized DataSet form on the caller's connection, with the same binding order as
        /// the DataTable version.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataSet ds, string tableName, List<clsDbParameter> parameters, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand("", connection, timeout);
                strSQL = funAddParameters(cmmTemp, parameters, strSQL, databaseType);
                cmmTemp.CommandText = strSQL;
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                if (string.IsNullOrEmpty(tableName)) return (adpTemp as DbDataAdapter).Fill(ds);
                return (adpTemp as DbDataAdapter).Fill(ds, tableName);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
            }
        }

        /// <summary>
        /// Own-connection DataSet form; the connection is closed in finally whether Fill succeeds
        /// or throws.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataSet ds, string tableName, string connectionString, string databaseType, int timeout = -999)
        {
            IDbConnection cnnTemp = null;
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                cnnTemp = CreateConnection_None(connectionString, databaseType);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(databaseType, ref strSQL);
                cmmTemp = CreateCommand(strSQL, cnnTemp, timeout);
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                if (string.IsNullOrEmpty(tableName)) return (adpTemp as DbDataAdapter).Fill(ds);
                return (adpTemp as DbDataAdapter).Fill(ds, tableName);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
                CloseConnection(cnnTemp);
            }
        }

        /// <summary>
        /// Own-connection DataSet form with parameters; prefixes are switched for the provider
        /// before CommandText is set.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(string strSQL, DataSet ds, string tableName, List<clsDbParameter> parameters, string connectionString, string databaseType, int timeout = -999)
        {
            IDbConnection cnnTemp = null;
            IDbDataAdapter adpTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                cnnTemp = CreateConnection_None(connectionString, databaseType);
                cmmTemp = CreateCommand("", cnnTemp, timeout);
                strSQL = funAddParameters(cmmTemp, parameters, strSQL, databaseType);
                cmmTemp.CommandText = strSQL;
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                if (string.IsNullOrEmpty(tableName)) return (adpTemp as DbDataAdapter).Fill(ds);
                return (adpTemp as DbDataAdapter).Fill(ds, tableName);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
                if (cmmTemp != null) cmmTemp.Dispose();
                CloseConnection(cnnTemp);
            }
        }

        /// <summary>
        /// Runs a command the caller built, with its own connection and parameters. The command is
        /// not disposed here, only the adapter, so the caller keeps ownership of it.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(IDbCommand cmmTemp, DataTable dt, string databaseType = "", int timeout = -999)
        {
            IDbDataAdapter adpTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                string strSQL = cmmTemp.CommandText;
                if (funGetQuerySQLTuning() && cmmTemp != null) cmmTemp.CommandText = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                // The timeout is reset from configuration on every call, replacing whatever the
                // caller set, unless an explicit timeout is passed.
                cmmTemp.CommandTimeout = funGetDbCommandTimeout();
                if (timeout != -999) cmmTemp.CommandTimeout = timeout;
                // Parameter prefixes in the text are switched only when databaseType is passed as
                // "oracle" or "mssql"; an empty databaseType leaves the text as the caller wrote
                // it.
                funReplaceParameterPrefix(cmmTemp, databaseType);
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(cmmTemp == null ? "" : cmmTemp.CommandText, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                return (adpTemp as DbDataAdapter).Fill(dt);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(cmmTemp == null ? "" : cmmTemp.CommandText, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
            }
        }

        /// <summary>
        /// DataSet variant of the command-taking form; table naming follows the other DataSet
        /// overloads.
        /// </summary>
        public static int ExecuteSQLQuery_Adapter(IDbCommand cmmTemp, DataSet ds, string tableName, string databaseType = "", int timeout = -999)
        {
            IDbDataAdapter adpTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                string strSQL = cmmTemp.CommandText;
                if (funGetQuerySQLTuning() && cmmTemp != null) cmmTemp.CommandText = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp.CommandTimeout = funGetDbCommandTimeout();
                if (timeout != -999) cmmTemp.CommandTimeout = timeout;
                funReplaceParameterPrefix(cmmTemp, databaseType);
                adpTemp = CreateDataAdapter(cmmTemp);
                logger?.WriteLog(cmmTemp == null ? "" : cmmTemp.CommandText, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                if (string.IsNullOrEmpty(tableName)) return (adpTemp as DbDataAdapter).Fill(ds);
                return (adpTemp as DbDataAdapter).Fill(ds, tableName);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(cmmTemp == null ? "" : cmmTemp.CommandText, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (adpTemp != null) (adpTemp as DbDataAdapter).Dispose();
            }
        }

        public static DbDataReader ExecuteSQLQuery_Reader(string strSQL, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            DbDataReader drTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            // Returns an open reader on the caller's connection, or null when the connection is
            // null. The caller must close the reader and keep the connection open until then; the
            // command created here is disposed once the reader exists.
            if (connection == null) return null;

            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand(strSQL, connection, timeout);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                drTemp = cmmTemp.ExecuteReader() as DbDataReader;
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (cmmTemp != null) cmmTemp.Dispose();
            }
            return drTemp;
        }

        /// <summary>
        /// Parameterized reader: parameters are attached before CommandText is set so their
        /// prefixes are already switched.
        /// </summary>
        public static DbDataReader ExecuteSQLQuery_Reader(string strSQL, List<clsDbParameter> parameters, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            DbDataReader drTemp = null;
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            if (connection == null) return null;

            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand("", connection, timeout);
                strSQL = funAddParameters(cmmTemp, parameters, strSQL, databaseType);
                cmmTemp.CommandText = strSQL;
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                drTemp = cmmTemp.ExecuteReader() as DbDataReader;
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (cmmTemp != null) cmmTemp.Dispose();
            }
            return drTemp;
        }

        public static object ExecuteSQLQuery_Scalar(string strSQL, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand(strSQL, connection, timeout);
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                // Returns the first column of the first row, or null when the query yields no
                // rows, as ExecuteScalar does.
                return cmmTemp.ExecuteScalar();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (cmmTemp != null) cmmTemp.Dispose();
            }
        }

        /// <summary>
        /// Parameterized scalar form with the same binding order as the other parameterized
        /// queries.
        /// </summary>
        public static object ExecuteSQLQuery_Scalar(string strSQL, List<clsDbParameter> parameters, IDbConnection connection, string databaseType = "", int timeout = -999)
        {
            IDbCommand cmmTemp = null;
            obvaBex.MESLog logger = null;
            string strMethodName = "";
            try
            {
                MethodBase method = new StackTrace(true).GetFrame(1).GetMethod();
                strMethodName = method.ReflectedType.ToString() + "." + method.Name;
                logger = new obvaBex.MESLog(strMethodName, true);
                if (funGetQuerySQLTuning()) strSQL = SQLCommandTuning(string.IsNullOrEmpty(databaseType) ? funGetDataBaseType(databaseType.Replace(KEY_TYPE, "")) : databaseType, ref strSQL);
                cmmTemp = CreateCommand("", connection, timeout);
                strSQL = funAddParameters(cmmTemp, parameters, strSQL, databaseType);
                cmmTemp.CommandText = strSQL;
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Debug, null, strMethodName);
                return cmmTemp.ExecuteScalar();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                throw;
            }
            finally
            {
                if (cmmTemp != null) cmmTemp.Dispose();
            }
        }

        /// <summary>
        /// 將參數加入 Command，並依資料庫類型調整 SQL 內的參數前綴
        /// </summary>
        private static string funAddParameters(IDbCommand cmmTemp, List<clsDbParameter> parameters, string strSQL, string databaseType)
        {
            // A null list leaves the SQL unchanged and adds nothing; null entries in the list are
            // skipped.
            if (parameters == null) return strSQL;

            foreach (clsDbParameter parameter in parameters)
            {
                if (parameter == null) continue;

                AddCommandParameter(cmmTemp, parameter);
                // Oracle commands turn "@Name" into ":Name" and SQL Server commands turn ":Name"
                // into "@Name", one parameter at a time by substring replacement. Example:
                // parameter LotNo on a SqlCommand makes "WHERE LotNo=:LotNo" into "WHERE
                // LotNo=@LotNo".
                if (cmmTemp is Oracle.ManagedDataAccess.Client.OracleCommand)
                    strSQL = strSQL.Replace("@" + parameter.Name, ":" + parameter.Name);
                else if (cmmTemp is SqlCommand)
                    strSQL = strSQL.Replace(":" + parameter.Name, "@" + parameter.Name);
                else
                {
                    // For other command types the choice falls back on databaseType, or on the
                    // configured default when it is empty.
                    string strDatabaseType = string.IsNullOrEmpty(databaseType) ? funGetDataBaseType("") : databaseType;
                    if (strDatabaseType == "oracle")
                        strSQL = strSQL.Replace("@" + parameter.Name, ":" + parameter.Name);
                    else if (strDatabaseType == "mssql")
                        strSQL = strSQL.Replace("@" + parameter.Name, ":" + parameter.Name);
                }
            }

            return strSQL;
        }

        /// <summary>
        /// 依資料庫類型調整 Command 內的參數前綴
        /// </summary>
        private static void funReplaceParameterPrefix(IDbCommand cmmTemp, string databaseType)
        {
            // Uses the names already attached to the command; each name's prefix is switched in
            // CommandText according to databaseType, and any other type leaves the text alone.
            if (cmmTemp.Parameters != null && cmmTemp.Parameters.Count > 0)
            {
                foreach (IDbDataParameter parameter in cmmTemp.Parameters)
                {
                    if (parameter == null) continue;

                    if (databaseType == "oracle")
                        cmmTemp.CommandText = cmmTemp.CommandText.Replace("@" + parameter.ParameterName, ":" + parameter.ParameterName);
                    else if (databaseType == "mssql")
                        cmmTemp.CommandText = cmmTemp.CommandText.Replace(":" + parameter.ParameterName, "@" + parameter.ParameterName);
                }
            }
        }

        #endregion ExecuteSQLQuery

        #region ExecuteSQLNoneQuery

        public static void ExecuteSQLNoneQuery(string strDatabaseType, string strConnectionString, ref string strCommandText)
        {
            // Single-statement write with default checks: no expected row count (-999) and the
            // tblSYSDMLMonitor limit enabled.
            funExecuteSQLNoneQuery(strDatabaseType, strConnectionString, ref strCommandText, -999, true);
        }

        public static void ExecuteSQLNoneQuery(string strDatabaseType, string strConnectionString, ref string strCommandText, int iChkRowCount, bool blnChkMonitor)
        {
            // Caller-chosen checks: iChkRowCount above -1 becomes both the row limit and the exact
            // count expected; blnChkMonitor false skips the monitor lookup.
            funExecuteSQLNoneQuery(strDatabaseType, strConnectionString, ref strCommandText, iChkRowCount, blnChkMonitor);
        }

        private static void funExecuteSQLNoneQuery(string strDatabaseType, string strConnectionString, ref string strCommandText, int iChkRowCount, bool blnChkMonitor)
        {
            string strMethodName = "";
            string strNamespace;
            obvaBex.MESLog logger = null;
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            // One GUID per call groups every audit row this call writes under the same TransID.
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            int intAffectRows = 0;
            int intLimitRows = -1;
            string strTableName = "";
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                // Frame 3 skips funGetCallerMethod, this method and the public wrapper, so the
                // logged name is the wrapper's caller.
                funGetCallerMethod(3, out strMethodName, out strNamespace);
                logger = new obvaBex.MESLog(strNamespace, true);
                // Unlike queries, writes are always tuned for the target database, whatever the
                // query-tuning setting says.
                strCommandText = SQLCommandTuning(strDatabaseType, ref strCommandText);

                // The monitor lookup runs on its own short-lived connection, closed before the
                // transaction starts.
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                if (blnChkMonitor) funDataProtect_Hanlder(cnnTemp, strCommandText, ref intLimitRows, ref strTableName);
                // An explicit expected count replaces the monitor limit. Example: iChkRowCount 1
                // means exactly one row must change; zero rows raises 0000-200034 and two rows
                // raise 0000-200032.
                if (iChkRowCount > -1) intLimitRows = iChkRowCount;
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                // The command is created without text on the new connection and tied to the
                // transaction; CommandText is set just before execution.
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                logger?.WriteLog(strCommandText, obvaBex.obvaBexLevel.Info, null, strMethodName);
                cmmKernal.CommandText = strCommandText;
                intAffectRows = cmmKernal.ExecuteNonQuery();
                // The row check runs inside the open transaction, so a violation throws before
                // Commit and the catch rolls the change back.
                funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strCommandText, strMethodName, intAffectRows, intLimitRows, iChkRowCount, strTableName);
                // The audit row is written with the same command, so it belongs to this
                // transaction and disappears on rollback.
                funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strCommandText, strMethodName, strTranID, cmmKernal);
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strCommandText, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                // Rollback undoes the statement and any audit rows; the exception is then rethrown
                // unchanged.
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                // Command and connection are disposed in finally, on both the committed and the
                // rolled-back path.
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// Runs one statement in its own transaction with tuning and Info logging, but no monitor
        /// lookup, row check or audit row.
        /// </summary>
        public static void ExecuteSQLNoneQuery_NoLimitRows(string strDatabaseType, string strConnectionString, ref string strCommandText)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            string strMethodName;
            string strNamespace;
            // Frame 2 is the direct caller, since no wrapper sits between it and this method.
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                strCommandText = SQLCommandTuning(strDatabaseType, ref strCommandText);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;
                logger?.WriteLog(strCommandText, obvaBex.obvaBexLevel.Info, null, strMethodName);
                cmmKernal.CommandText = strCommandText;
                cmmKernal.ExecuteNonQuery();
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strCommandText, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// 以 "||" 分隔的 SQL，第一段為指令，其餘為依序取代 "?" 的參數值
        /// </summary>
        private static string funBindSplitParameters(string strDatabaseType, IDataParameterCollection parameters, string strSQL)
        {
            // Splits a "||"-joined string: the first piece is the SQL, each later piece one value.
            // Each "?" in order gets a numbered name bound to the next value, and an empty piece
            // binds DBNull. Oracle example: "UPDATE T SET A=? WHERE K=?||x||" becomes
            // ":NodeXMLString_NEW1" and ":NodeXMLString_NEW2" with values "x" and DBNull.
            string[] arrSQL = Strings.Split(strSQL, "||", -1, CompareMethod.Binary);
            // Only the SQL piece is tuned; the values are bound as given.
            strSQL = SQLCommandTuning(strDatabaseType, ref arrSQL[0]);
            // The collection is cleared first so parameters left from a previous statement on the
            // same command do not remain.
            parameters.Clear();
            for (int LoopCounter = 1; LoopCounter <= arrSQL.Length - 1; LoopCounter++)
            {
                if (strDatabaseType == "oracle")
                {
                    // Replace with start 1 and count 1 changes only the first remaining "?", so
                    // successive passes consume placeholders left to right.
                    strSQL = Strings.Replace(strSQL, "?", ":NodeXMLString_NEW" + LoopCounter.ToString(), 1, 1, CompareMethod.Binary);
                    if (arrSQL[LoopCounter] == "")
                        parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter(":NodeXMLString_NEW" + LoopCounter.ToString(), DBNull.Value));
                    else
                        parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter(":NodeXMLString_NEW" + LoopCounter.ToString(), arrSQL[LoopCounter]));
                }
                else if (strDatabaseType == "mssql")
                {
                    strSQL = Strings.Replace(strSQL, "?", "@NodeXMLString_NEW" + LoopCounter.ToString(), 1, 1, CompareMethod.Binary);
                    if (arrSQL[LoopCounter] == "")
                        parameters.Add(new SqlParameter("@NodeXMLString_NEW" + LoopCounter.ToString(), DBNull.Value));
                    else
                        parameters.Add(new SqlParameter("@NodeXMLString_NEW" + LoopCounter.ToString(), arrSQL[LoopCounter]));
                }
            }
            return strSQL;
        }

        /// <summary>
        /// Runs every statement of CollectionSQL in one transaction. Each is checked against its
        /// tblSYSDMLMonitor limit, with no exact count expected, and audited; the first failure
        /// rolls all of them back.
        /// </summary>
        public static void ExecuteSQLNoneQuery_UPD(string strDatabaseType, string strConnectionString, Collection CollectionSQL)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                // Limits and table names fill colLimitRows and colTableName in the same 1-based
                // order as CollectionSQL, on a connection closed before the transaction opens.
                funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                int intIndex = 0;
                foreach (object item in CollectionSQL)
                {
                    strSQL = item.ToString();
                    intIndex++;
                    // intIndex walks the limit and table collections in step with the enumeration
                    // of CollectionSQL.
                    intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                    strTableName = colTableName[intIndex].ToString();
                    cmmKernal.Parameters.Clear();
                    // Statements containing "||" carry their values inline and are bound through
                    // funBindSplitParameters, which also tunes the SQL part; the parameter dump is
                    // logged instead of the bare text.
                    if (Strings.InStr(strSQL, "||", CompareMethod.Binary) != 0)
                    {
                        strSQL = funBindSplitParameters(strDatabaseType, cmmKernal.Parameters, strSQL);
                        cmmKernal.CommandText = strSQL;
                        WriteLog_Parameter(cmmKernal, strMethodName, logger);
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        // Parameters are cleared before the row check and audit insert, which
                        // reuse the same command.
                        cmmKernal.Parameters.Clear();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                    else
                    {
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// Same statement loop as ExecuteSQLNoneQuery_UPD without monitor limits, row checks or
        /// audit rows.
        /// </summary>
        public static void ExecuteSQLNoneQuery_UPD_NoLimitRows(string strDatabaseType, string strConnectionString, Collection CollectionSQL)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                foreach (object item in CollectionSQL)
                {
                    strSQL = item.ToString();
                    cmmKernal.Parameters.Clear();
                    if (Strings.InStr(strSQL, "||", CompareMethod.Binary) != 0)
                    {
                        strSQL = funBindSplitParameters(strDatabaseType, cmmKernal.Parameters, strSQL);
                        cmmKernal.CommandText = strSQL;
                        WriteLog_Parameter(cmmKernal, strMethodName, logger);
                        cmmKernal.ExecuteNonQuery();
                        cmmKernal.Parameters.Clear();
                    }
                    else
                    {
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        cmmKernal.ExecuteNonQuery();
                    }
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// 執行 DataSet 中 SQLCOMMAND 欄位的指令，失敗的資料列以 XML 回傳
        /// </summary>
        public static string ExecuteSQLNoneQuery_Upd2(string strDatabaseType, string strConnectionString, DataSet dsUpdate)
        {
            // Runs each row's SQLCOMMAND in one transaction but keeps going past failures: a
            // failing row is logged and copied into an XML fragment, and the rest still run. The
            // transaction is committed at the end, so successful rows persist even when others
            // failed.
            string strReturn = "";
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strErrorXML = "";
            string strTableName = "";
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            obvaBex.MESLog logger = null;
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                // Only the first table of the DataSet is read; its TableName becomes the element
                // name for failed rows.
                DataTable dtUpdate = dsUpdate.Tables[0];
                strTableName = dtUpdate.TableName;
                for (int intRow = 0; intRow <= dtUpdate.Rows.Count - 1; intRow++)
                {
                    try
                    {
                        logger?.WriteLog(dtUpdate.Rows[intRow]["SQLCOMMAND"].ToString(), obvaBex.obvaBexLevel.Info, null, strMethodName);
                        cmmKernal.Parameters.Clear();
                        // The text runs as stored, without SQLCommandTuning, monitor limits or row
                        // checks.
                        cmmKernal.CommandText = dtUpdate.Rows[intRow]["SQLCOMMAND"].ToString();
                        cmmKernal.ExecuteNonQuery();
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, dtUpdate.Rows[intRow]["SQLCOMMAND"].ToString(), strMethodName, strTranID, cmmKernal);
                    }
                    catch (Exception ex)
                    {
                        logger?.WriteLog(dtUpdate.Columns.Contains("SQLCOMMAND") ? dtUpdate.Rows[intRow]["SQLCOMMAND"].ToString() : "Column:SQLCOMMAND Not exists", obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                        // Each failed row becomes one element named after the table, with one
                        // child per column whose value passes through SecurityElement.Escape.
                        // Example: table UPD with columns SQLCOMMAND and KEY and key value a<b
                        // gives <UPD><SQLCOMMAND>...</SQLCOMMAND><KEY>a&lt;b</KEY></UPD>.
                        strErrorXML = strErrorXML + "<" + strTableName + ">";
                        for (int intColumn = 0; intColumn <= dtUpdate.Columns.Count - 1; intColumn++)
                            strErrorXML = strErrorXML + "<" + dtUpdate.Columns[intColumn].ColumnName + ">" + System.Security.SecurityElement.Escape(dtUpdate.Rows[intRow][intColumn].ToString()) + "</" + dtUpdate.Columns[intColumn].ColumnName + ">";
                        strErrorXML = strErrorXML + "</" + strTableName + ">";
                    }
                }
                // Commit runs after the loop whatever rows failed; only errors outside the per-row
                // try reach the rollback below.
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strTableName, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
                // The XML result is built in finally; an empty strErrorXML leaves the return value
                // empty, which means every row succeeded. When the outer catch rethrows, the value
                // is built but never returned.
                if (strErrorXML != "")
                {
                    strErrorXML = "<NewDataSet>" + strErrorXML + "</NewDataSet>";
                    // Failed rows are wrapped in NewDataSet and handed to
                    // iMESComXML.CombineXMLReturnValue along with the table name.
                    strReturn = iMESComXML.CombineXMLReturnValue("executesqlnonequeryupd2", strTableName, "DataSet", "", strErrorXML, "");
                }
            }
            return strReturn;
        }

        /// <summary>
        /// Like ExecuteSQLNoneQuery_UPD but without "||" value binding: every statement is tuned
        /// and run as plain text, with its monitor limit checked and an audit row written.
        /// </summary>
        public static void ExecuteSQLNoneQuery_UPD3(string strDatabaseType, string strConnectionString, Collection CollectionSQL)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            obvaBex.MESLog logger = null;
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                int intIndex = 0;
                foreach (object item in CollectionSQL)
                {
                    strSQL = item.ToString();
                    intIndex++;
                    intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                    strTableName = colTableName[intIndex].ToString();
                    strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                    cmmKernal.CommandText = strSQL;
                    logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                    intAffectRows = cmmKernal.ExecuteNonQuery();
                    funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                    funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// Same flow as ExecuteSQLNoneQuery_UPD, with "||" value binding, monitor limits and audit
        /// rows; parameters are cleared after a bound statement rather than at the start of each
        /// one.
        /// </summary>
        public static void ExecuteSQLNoneQuery_UPDCheckRowCount(string strDatabaseType, string strConnectionString, Collection CollectionSQL)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                int intIndex = 0;
                foreach (object item in CollectionSQL)
                {
                    strSQL = item.ToString();
                    intIndex++;
                    intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                    strTableName = colTableName[intIndex].ToString();
                    if (Strings.InStr(strSQL, "||", CompareMethod.Binary) != 0)
                    {
                        strSQL = funBindSplitParameters(strDatabaseType, cmmKernal.Parameters, strSQL);
                        cmmKernal.CommandText = strSQL;
                        WriteLog_Parameter(cmmKernal, strMethodName, logger);
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        cmmKernal.Parameters.Clear();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                    else
                    {
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        public static void ExecuteSQLNoneQuery_ChkRowCount(string strDatabaseType, string strConnectionString, Collection CollectionSQL, Collection CollectionSQL_Rows)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            obvaBex.MESLog logger = null;
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                // Runs statements with caller-given expected counts paired by position with
                // CollectionSQL_Rows; unequal sizes throw 0000-203085 before any connection opens.
                if (CollectionSQL.Count != CollectionSQL_Rows.Count)
                    throw new iMESException.MESException("0000-203085", "SQLCommand collection(" + CollectionSQL.Count.ToString() + ") and check affect row collection(" + CollectionSQL_Rows.Count.ToString() + "),count is not balance!");

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                // Expected counts feed funDataProtect_Hanlder: a positive n becomes limit n, a
                // value below -1 becomes limit |n|, and 0 or -1 keep the monitor limit. Statements
                // that are not UPDATE or DELETE always get limit -1, so no row check applies to
                // them.
                funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName, CollectionSQL_Rows);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                for (int LoopCounter = 1; LoopCounter <= CollectionSQL.Count; LoopCounter++)
                {
                    intLimitRows = Convert.ToInt32(colLimitRows[LoopCounter]);
                    strTableName = colTableName[LoopCounter].ToString();
                    string strSQL = CollectionSQL[LoopCounter].ToString();
                    strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                    long lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                    cmmKernal.CommandText = strSQL;
                    logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                    intAffectRows = cmmKernal.ExecuteNonQuery();
                    cmmKernal.Parameters.Clear();
                    // The check pairs the limit with the expected count. Example: expected 1 and 0
                    // rows changed raises 0000-200034; expected -5 with 7 rows raises 0000-203105
                    // because limit 5 is exceeded; expected -5 with 3 rows passes.
                    funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, Convert.ToInt32(lngSpecifyRows), strTableName);
                    funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                // A null command means the failure came before the transaction opened; otherwise
                // the command's last text is logged.
                if (cmmKernal == null)
                    logger?.WriteLog("cmmKernal is nothing", obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                else
                    logger?.WriteLog(cmmKernal.CommandText, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        public static int ExecuteSQLNoneQuery_ReturnRowCount(string strDatabaseType, string strConnectionString, string strCommandText)
        {
            int intReturn = 0;
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            obvaBex.MESLog logger = null;
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                // Single-statement write that returns the affected row count after checking it
                // against the monitor limit; no exact count is expected.
                strCommandText = SQLCommandTuning(strDatabaseType, ref strCommandText);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                funDataProtect_Hanlder(cnnTemp, strCommandText, ref intLimitRows, ref strTableName);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                logger?.WriteLog(strCommandText, obvaBex.obvaBexLevel.Info, null, strMethodName);
                cmmKernal.CommandText = strCommandText;
                intAffectRows = cmmKernal.ExecuteNonQuery();
                // The count is stored before the row check, but a failed check throws, so a caller
                // sees the number only when the transaction committed.
                intReturn = intAffectRows;
                funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strCommandText, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strCommandText, strMethodName, strTranID, cmmKernal);
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strCommandText, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
            return intReturn;
        }

        /// <summary>
        /// Runs optional plain statements and then one optional parameterized statement in a single
        /// transaction. The parameterized part is skipped when strParameterCommandText is the
        /// literal "Null" or CollectionParameter is empty; its provider parameter objects are added
        /// as given and their values copied into tblSYSTrans_CLOB when auditing is on.
        /// </summary>
        public static void ExecuteSQLNoneQuery_CLOB(string strDatabaseType, string strConnectionString, Collection CollectionSQL = null, string strParameterCommandText = "Null", Collection CollectionParameter = null, Collection CollectionSQL_Rows = null)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            long lngSpecifyRows;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                // The monitor lookup covers only CollectionSQL; the parameterized statement has no
                // limit or row check.
                if (CollectionSQL != null && CollectionSQL.Count > 0)
                    funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName, CollectionSQL_Rows);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                if (CollectionSQL != null && CollectionSQL.Count > 0)
                {
                    // Expected counts are optional here: without CollectionSQL_Rows each statement
                    // is checked only against its monitor limit.
                    if (CollectionSQL_Rows != null && CollectionSQL.Count != CollectionSQL_Rows.Count)
                        throw new iMESException.MESException("0000-203085", "SQLCommand collection(" + CollectionSQL.Count.ToString() + ") and check affect row collection(" + CollectionSQL_Rows.Count.ToString() + "),count is not balance!");

                    for (int LoopCounter = 1; LoopCounter <= CollectionSQL.Count; LoopCounter++)
                    {
                        intLimitRows = Convert.ToInt32(colLimitRows[LoopCounter]);
                        strTableName = colTableName[LoopCounter].ToString();
                        strSQL = CollectionSQL[LoopCounter].ToString();
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        if (CollectionSQL_Rows != null)
                            lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                        else
                            lngSpecifyRows = -1;
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, Convert.ToInt32(lngSpecifyRows), strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                }

                if (strParameterCommandText != "Null" && CollectionParameter.Count > 0)
                {
                    cmmKernal.Parameters.Clear();
                    strParameterCommandText = SQLCommandTuning(strDatabaseType, ref strParameterCommandText);
                    cmmKernal.CommandText = strParameterCommandText;
                    // Parameters are added by 1-based position from the collection.
                    for (int LoopCounter = 1; LoopCounter <= CollectionParameter.Count; LoopCounter++)
                        cmmKernal.Parameters.Add(CollectionParameter[LoopCounter]);
                    WriteLog_Parameter(cmmKernal, strMethodName, logger);
                    cmmKernal.ExecuteNonQuery();
                    cmmKernal.Parameters.Clear();
                    // The audit row for the parameterized statement is written after execution
                    // because funInsertTransactionLog clears the command's parameters; the
                    // collection is passed as CLOB values, so each gets its own tblSYSTrans_CLOB
                    // row under the same SQLID.
                    funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strParameterCommandText, strMethodName, strTranID, cmmKernal, CollectionParameter, null);
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(string.Format("{0}\r\n{1}", strSQL, strParameterCommandText), obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// Like ExecuteSQLNoneQuery_CLOB with several parameterized statements:
        /// arrParameterCommandText[i] is paired with the Collection in arrParameter[i], and each
        /// pair is tuned, executed and audited in turn.
        /// </summary>
        public static void ExecuteSQLNoneQuery_CLOB_Multi(string strDatabaseType, string strConnectionString, Collection CollectionSQL = null, ArrayList arrParameterCommandText = null, ArrayList arrParameter = null, Collection CollectionSQL_Rows = null)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            long lngSpecifyRows;
            string strParameterSQL = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                if (CollectionSQL != null && CollectionSQL.Count > 0)
                    funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName, CollectionSQL_Rows);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                if (CollectionSQL != null && CollectionSQL.Count > 0)
                {
                    if (CollectionSQL_Rows != null && CollectionSQL.Count != CollectionSQL_Rows.Count)
                        throw new iMESException.MESException("0000-203085", "SQLCommand collection(" + CollectionSQL.Count.ToString() + ") and check affect row collection(" + CollectionSQL_Rows.Count.ToString() + "),count is not balance!");

                    for (int LoopCounter = 1; LoopCounter <= CollectionSQL.Count; LoopCounter++)
                    {
                        intLimitRows = Convert.ToInt32(colLimitRows[LoopCounter]);
                        strTableName = colTableName[LoopCounter].ToString();
                        strSQL = CollectionSQL[LoopCounter].ToString();
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        if (CollectionSQL_Rows != null)
                            lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                        else
                            lngSpecifyRows = -1;
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, Convert.ToInt32(lngSpecifyRows), strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                }

                if (arrParameterCommandText != null && arrParameter != null && arrParameterCommandText.Count > 0 && arrParameter.Count > 0)
                {
                    for (int intIndex = 0; intIndex <= arrParameterCommandText.Count - 1; intIndex++)
                    {
                        cmmKernal.Parameters.Clear();
                        string strCommandText = arrParameterCommandText[intIndex].ToString();
                        strParameterSQL = SQLCommandTuning(strDatabaseType, ref strCommandText);
                        cmmKernal.CommandText = strParameterSQL;
                        // arrParameter is read at the same zero-based index as the command text;
                        // its items are expected to be Collections of provider parameter objects.
                        Collection colParameter = arrParameter[intIndex] as Collection;
                        for (int LoopCounter = 1; LoopCounter <= colParameter.Count; LoopCounter++)
                            cmmKernal.Parameters.Add(colParameter[LoopCounter]);
                        WriteLog_Parameter(cmmKernal, strMethodName, logger);
                        cmmKernal.ExecuteNonQuery();
                        cmmKernal.Parameters.Clear();
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strParameterSQL, strMethodName, strTranID, cmmKernal, colParameter, null);
                    }
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(string.Format("{0}\r\n{1}", strSQL, strParameterSQL), obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// Same as ExecuteSQLNoneQuery_CLOB, but the parameterized statement writes no audit row
        /// and is logged as plain text instead of a parameter dump.
        /// </summary>
        public static void ExecuteSQLNoneQuery_CLOB_NoneTrasLogClob(string strDatabaseType, string strConnectionString, Collection CollectionSQL = null, string strParameterCommandText = "Null", Collection CollectionParameter = null, Collection CollectionSQL_Rows = null)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            long lngSpecifyRows;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                if (CollectionSQL != null && CollectionSQL.Count > 0)
                    funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName, CollectionSQL_Rows);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                if (CollectionSQL != null && CollectionSQL.Count > 0)
                {
                    if (CollectionSQL_Rows != null && CollectionSQL.Count != CollectionSQL_Rows.Count)
                        throw new iMESException.MESException("0000-203085", "SQLCommand collection(" + CollectionSQL.Count.ToString() + ") and check affect row collection(" + CollectionSQL_Rows.Count.ToString() + "),count is not balance!");

                    for (int LoopCounter = 1; LoopCounter <= CollectionSQL.Count; LoopCounter++)
                    {
                        intLimitRows = Convert.ToInt32(colLimitRows[LoopCounter]);
                        strTableName = colTableName[LoopCounter].ToString();
                        strSQL = CollectionSQL[LoopCounter].ToString();
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        if (CollectionSQL_Rows != null)
                            lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                        else
                            lngSpecifyRows = -1;
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, Convert.ToInt32(lngSpecifyRows), strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                }

                if (strParameterCommandText != "Null")
                {
                    cmmKernal.Parameters.Clear();
                    strParameterCommandText = SQLCommandTuning(strDatabaseType, ref strParameterCommandText);
                    cmmKernal.CommandText = strParameterCommandText;
                    logger?.WriteLog(strParameterCommandText, obvaBex.obvaBexLevel.Info, null, strMethodName);
                    for (int LoopCounter = 1; LoopCounter <= CollectionParameter.Count; LoopCounter++)
                        cmmKernal.Parameters.Add(CollectionParameter[LoopCounter]);
                    cmmKernal.ExecuteNonQuery();
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(string.Format("{0}\r\n{1}", strSQL, strParameterCommandText), obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        public static string ExecuteSQLNoneQuery_ArrayBinding(string strDatabaseType, string strConnectionString, Dictionary<uint, _SQLContent> SQLContents)
        {
            // Default entry point: ChkRows are not enforced as exact counts, and monitor limits
            // apply.
            return funExecuteSQLNoneQuery_ArrayBinding(strDatabaseType, strConnectionString, SQLContents, false, true);
        }

        public static string ExecuteSQLNoneQuery_ArrayBinding(string strDatabaseType, string strConnectionString, Dictionary<uint, _SQLContent> SQLContents, bool blnChkRowCount, bool blnChkMonitor)
        {
            // Lets the caller choose whether ChkRows are enforced and whether monitor limits
            // apply.
            return funExecuteSQLNoneQuery_ArrayBinding(strDatabaseType, strConnectionString, SQLContents, blnChkRowCount, blnChkMonitor);
        }

        /// <summary>
        /// Runs every _SQLContent in the dictionary's enumeration order inside one transaction.
        /// Statements without parameters run once. Parameterized statements run once per element on
        /// SQL Server, or once in total through Oracle array binding for any other type, using the
        /// typed arrays in SQLParameter.
        /// </summary>
        private static string funExecuteSQLNoneQuery_ArrayBinding(string strDatabaseType, string strConnectionString, Dictionary<uint, _SQLContent> SQLContents, bool blnChkRowCount, bool blnChkMonitor)
        {
            string strReturn = "";
            string strMethodName = "";
            string strNamespace;
            obvaBex.MESLog logger = null;
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbCommand cmmLog = null;
            IDbTransaction csnTransaction = null;
            string strDataBaseConn;
            string strSQL = "";
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            Collection colSQL = new Collection();
            Collection colSQL_Rows = null;
            Collection colLimitRows = null;
            Collection colTableName = null;
            try
            {
                // Frame 3 skips funGetCallerMethod, this method and its public wrapper.
                funGetCallerMethod(3, out strMethodName, out strNamespace);
                logger = new obvaBex.MESLog(strNamespace, true);
                blnTransactionLog = funGetTransactionLogFlag();
                strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
                // Unlike the other write paths, the monitor lookup and the transaction share this
                // one connection.
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);

                // With blnChkRowCount each ChkRows value serves as both expected count and limit,
                // in enumeration order.
                if (blnChkRowCount)
                {
                    colSQL_Rows = new Collection();
                    colLimitRows = new Collection();
                    foreach (KeyValuePair<uint, _SQLContent> item in SQLContents)
                    {
                        colSQL_Rows.Add(item.Value.SQLBase.ChkRows);
                        colLimitRows.Add(item.Value.SQLBase.ChkRows);
                    }
                }

                // With the monitor on, limits are rebuilt by funDataProtect_Hanlder from the
                // statement texts, using colSQL_Rows when present, and table names are collected
                // for error messages.
                if (blnChkMonitor)
                {
                    colTableName = new Collection();
                    colLimitRows = new Collection();
                    foreach (KeyValuePair<uint, _SQLContent> item in SQLContents)
                    {
                        colSQL_Rows?.Add(item.Value.SQLBase.ChkRows);
                        colSQL.Add(item.Value.SQLBase.SQLStmt);
                    }
                    funDataProtect_Hanlder(cnnTemp, colSQL, colLimitRows, colTableName, colSQL_Rows);
                }

                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Transaction = csnTransaction;

                try
                {
                    int intIndex = 0;
                    foreach (KeyValuePair<uint, _SQLContent> item in SQLContents)
                    {
                        intIndex++;
                        _SQLContent content = item.Value;
                        _SQLBase sqlBase = content.SQLBase;
                        strSQL = SQLCommandTuning(strDatabaseType, ref sqlBase.SQLStmt);
                        int intAffectRows = 0;
                        // Per-statement defaults are limit -1 and expected -1, meaning no check,
                        // unless the collections above were built.
                        int intLimitRows = -1;
                        int intSpecifyRows = -1;
                        string strTableName = "";
                        if (colSQL_Rows != null) intSpecifyRows = Convert.ToInt32(colSQL_Rows[intIndex]);
                        if (colLimitRows != null) intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                        if (colTableName != null) strTableName = colTableName[intIndex].ToString();

                        if (!sqlBase.HasParameter)
                        {
                            cmmKernal.Parameters.Clear();
                            cmmKernal.CommandText = strSQL;
                            logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                            intAffectRows = cmmKernal.ExecuteNonQuery();
                            cmmKernal.Parameters.Clear();
                        }
                        else
                        {
                            _SQLParameter sqlParameter = content.SQLParameter;
                            // SQL Server runs the statement once per element with scalar
                            // parameters, and the affected rows are summed into one total.
                            if (strDatabaseType == "mssql")
                            {
                                for (uint intElement = 0; intElement <= sqlParameter.ParaElementQty - 1; intElement++)
                                {
                                    int index = (int)intElement;
                                    // ":Name" placeholders become "@Name"; after the first element
                                    // the text already holds '@' names and the replace changes
                                    // nothing.
                                    foreach (KeyValuePair<string, string> name in sqlBase.ParameterNames)
                                        strSQL = strSQL.Replace(":" + name.Key, "@" + name.Key);
                                    cmmKernal.CommandText = strSQL;

                                    foreach (KeyValuePair<string, string> name in sqlBase.ParameterNames)
                                    {
                                        string strName = name.Key;
                                        SqlParameter parameter = null;
                                        // Sentinels stand for NULL: a null string or byte array,
                                        // Int32 -999, Decimal -999, or a DateTime less than one
                                        // whole day after iMESConst.defDateTime all bind DBNull.
                                        // Example: an int array { 5, -999 } writes 5 in the first
                                        // execution and NULL in the second.
                                        if (name.Value == "Varchar")
                                        {
                                            string[] values = sqlParameter.VarcharParameter[strName];
                                            parameter = new SqlParameter(strName, SqlDbType.NVarChar);
                                            if (values[index] != null) parameter.Value = values[index];
                                            else parameter.Value = DBNull.Value;
                                        }
                                        else if (name.Value == "Int32")
                                        {
                                            int[] values = sqlParameter.intParameter[strName];
                                            parameter = new SqlParameter(strName, SqlDbType.Int);
                                            if (values[index] != -999) parameter.Value = values[index];
                                            else parameter.Value = DBNull.Value;
                                        }
                                        else if (name.Value == "Decimal")
                                        {
                                            decimal[] values = sqlParameter.DecimalParameter[strName];
                                            parameter = new SqlParameter(strName, SqlDbType.Decimal);
                                            if (values[index] != -999m) parameter.Value = values[index];
                                            else parameter.Value = DBNull.Value;
                                        }
                                        else if (name.Value == "DateTime")
                                        {
                                            DateTime[] values = sqlParameter.DateTimeParameter[strName];
                                            parameter = new SqlParameter(strName, SqlDbType.DateTime);
                                            if ((int)(values[index] - iMESConst.defDateTime).TotalDays > 0) parameter.Value = values[index];
                                            else parameter.Value = DBNull.Value;
                                        }
                                        else if (name.Value == "Blob")
                                        {
                                            byte[][] values = sqlParameter.BlobParameter[strName];
                                            parameter = new SqlParameter(strName, SqlDbType.VarBinary);
                                            if (values[index] != null) parameter.Value = values[index];
                                            else parameter.Value = DBNull.Value;
                                        }
                                        cmmKernal.Parameters.Add(parameter);
                                    }
                                    logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                                    intAffectRows += cmmKernal.ExecuteNonQuery();
                                    cmmKernal.Parameters.Clear();
                                    // Each element gets its own audit row, written with the same
                                    // command after its parameters are cleared.
                                    funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                                }
                            }
                            else
                            {
                                // Array binding: each parameter carries a whole array and one
                                // ExecuteNonQuery applies all ParaElementQty rows. BindByName
                                // makes names, not positions, match parameters to placeholders.
                                cmmKernal.CommandText = strSQL;
                                foreach (KeyValuePair<string, string> name in sqlBase.ParameterNames)
                                {
                                    OracleParameter parameter = new OracleParameter();
                                    parameter.ParameterName = name.Key;
                                    if (name.Value == "Varchar")
                                    {
                                        parameter.OracleDbType = OracleDbType.Varchar2;
                                        string[] values = sqlParameter.VarcharParameter[name.Key];
                                        OracleParameterStatus[] status = new OracleParameterStatus[values.Length];
                                        for (int i = 0; i <= values.Length - 1; i++)
                                        {
                                            // Entries start at Success; empty strings and the
                                            // literal "Null" are marked NullInsert, and every
                                            // other entry keeps Success.
                                            status[i] = OracleParameterStatus.Success;
                                            if (values[i] != null)
                                            {
                                                if (values[i].ToString() != "" && values[i].ToString() != "Null") status[i] = OracleParameterStatus.Success;
                                                else status[i] = OracleParameterStatus.NullInsert;
                                            }
                                        }
                                        parameter.ArrayBindStatus = status;
                                        parameter.Value = values;
                                    }
                                    else if (name.Value == "Int32")
                                    {
                                        parameter.OracleDbType = OracleDbType.Int32;
                                        int[] values = sqlParameter.intParameter[name.Key];
                                        OracleParameterStatus[] status = new OracleParameterStatus[values.Length];
                                        for (int i = 0; i <= values.Length - 1; i++)
                                        {
                                            // Int32 and Decimal entries equal to -999 are marked
                                            // NullInsert, the same sentinel as on the SQL Server
                                            // path.
                                            if (values[i] != -999) status[i] = OracleParameterStatus.Success;
                                            else status[i] = OracleParameterStatus.NullInsert;
                                        }
                                        parameter.ArrayBindStatus = status;
                                        parameter.Value = values;
                                    }
                                    else if (name.Value == "Decimal")
                                    {
                                        parameter.OracleDbType = OracleDbType.Decimal;
                                        decimal[] values = sqlParameter.DecimalParameter[name.Key];
                                        OracleParameterStatus[] status = new OracleParameterStatus[values.Length];
                                        for (int i = 0; i <= values.Length - 1; i++)
                                        {
                                            if (values[i] != -999m) status[i] = OracleParameterStatus.Success;
                                            else status[i] = OracleParameterStatus.NullInsert;
                                        }
                                        parameter.ArrayBindStatus = status;
                                        parameter.Value = values;
                                    }
                                    else if (name.Value == "DateTime")
                                    {
                                        parameter.OracleDbType = OracleDbType.Date;
                                        DateTime[] values = sqlParameter.DateTimeParameter[name.Key];
                                        OracleParameterStatus[] status = new OracleParameterStatus[values.Length];
                                        for (int i = 0; i <= values.Length - 1; i++)
                                        {
                                            // Dates less than one whole day after
                                            // iMESConst.defDateTime are inserted as NULL.
                                            if ((int)(values[i] - iMESConst.defDateTime).TotalDays > 0) status[i] = OracleParameterStatus.Success;
                                            else status[i] = OracleParameterStatus.NullInsert;
                                        }
                                        parameter.ArrayBindStatus = status;
                                        parameter.Value = values;
                                    }
                                    else if (name.Value == "Blob")
                                    {
                                        parameter.OracleDbType = OracleDbType.Blob;
                                        byte[][] values = sqlParameter.BlobParameter[name.Key];
                                        OracleParameterStatus[] status = new OracleParameterStatus[values.Length];
                                        for (int i = 0; i <= values.Length - 1; i++)
                                        {
                                            if (values[i] != null) status[i] = OracleParameterStatus.Success;
                                            else status[i] = OracleParameterStatus.NullInsert;
                                        }
                                        parameter.ArrayBindStatus = status;
                                        parameter.Value = values;
                                    }
                                    cmmKernal.Parameters.Add(parameter);
                                }
                                (cmmKernal as OracleCommand).ArrayBindCount = (int)sqlParameter.ParaElementQty;
                                (cmmKernal as OracleCommand).BindByName = true;
                                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                                // One call executes all elements; the returned count is compared
                                // against the limits below as a single total.
                                intAffectRows = cmmKernal.ExecuteNonQuery();
                                cmmKernal.Parameters.Clear();

                                // The audit row uses a separate command on the same transaction,
                                // so the ArrayBindCount and BindByName set on the main command do
                                // not apply to the single-row log insert.
                                cmmLog = CreateCommand(null, cnnTemp);
                                cmmLog.Transaction = csnTransaction;
                                funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmLog);
                                cmmLog.Dispose();
                            }
                        }
                        // The row check runs for every statement, parameterized or not, against
                        // the rows that statement changed.
                        funChkRowCount(blnTransactionLog, strDataBaseConn, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, intSpecifyRows, strTableName);
                    }
                }
                catch (Exception ex)
                {
                    logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                    // The inner catch logs and rolls back; the outer catch only rethrows, and
                    // finally disposes transaction, command and connection.
                    if (csnTransaction != null) csnTransaction.Rollback();
                    throw;
                }
                csnTransaction.Commit();
                // "success" is the only result other than an exception.
                strReturn = "success";
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction.Dispose();
                if (cmmKernal != null) cmmKernal.Dispose();
                CloseConnection(cnnTemp);
            }
            return strReturn;
        }

        /// <summary>
        /// Same shape as ExecuteSQLNoneQuery_CLOB without expected counts, but the parameterized
        /// statement's values are audited into tblSYSTrans_AttachFile as binary instead of
        /// tblSYSTrans_CLOB.
        /// </summary>
        public static void ExecuteSQLNoneQuery_AttachFile(string strDatabaseType, string strConnectionString, Collection CollectionSQL = null, string strParameterCommandText = "Null", Collection CollectionParameter = null)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                if (CollectionSQL != null && CollectionSQL.Count > 0)
                    funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                if (CollectionSQL != null && CollectionSQL.Count > 0)
                {
                    int intIndex = 0;
                    foreach (object item in CollectionSQL)
                    {
                        strSQL = item.ToString();
                        intIndex++;
                        intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                        strTableName = colTableName[intIndex].ToString();
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        cmmKernal.Parameters.Clear();
                        intAffectRows = cmmKernal.ExecuteNonQuery();
                        funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                        funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                    }
                }

                if (strParameterCommandText != "Null")
                {
                    cmmKernal.Parameters.Clear();
                    strParameterCommandText = SQLCommandTuning(strDatabaseType, ref strParameterCommandText);
                    cmmKernal.CommandText = strParameterCommandText;
                    for (int LoopCounter = 1; LoopCounter <= CollectionParameter.Count; LoopCounter++)
                        cmmKernal.Parameters.Add(CollectionParameter[LoopCounter]);
                    WriteLog_Parameter(cmmKernal, strMethodName, logger);
                    cmmKernal.ExecuteNonQuery();
                    cmmKernal.Parameters.Clear();
                    // Passing the collection in the BLOB slot routes each value to
                    // funInsertTransactionLog_BLOB.
                    funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strParameterCommandText, strMethodName, strTranID, cmmKernal, null, CollectionParameter);
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(string.Format("{0}\r\n{1}", strSQL, strParameterCommandText), obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// AttachFile variant without monitor limits, row checks or audit rows.
        /// </summary>
        public static void ExecuteSQLNoneQuery_AttachFile_NoLimitRows(string strDatabaseType, string strConnectionString, Collection CollectionSQL = null, string strParameterCommandText = "Null", Collection CollectionParameter = null)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                if (CollectionSQL != null && CollectionSQL.Count > 0)
                {
                    foreach (object item in CollectionSQL)
                    {
                        strSQL = item.ToString();
                        strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                        cmmKernal.CommandText = strSQL;
                        logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                        cmmKernal.Parameters.Clear();
                        cmmKernal.ExecuteNonQuery();
                    }
                }

                if (strParameterCommandText != "Null")
                {
                    cmmKernal.Parameters.Clear();
                    strParameterCommandText = SQLCommandTuning(strDatabaseType, ref strParameterCommandText);
                    cmmKernal.CommandText = strParameterCommandText;
                    for (int LoopCounter = 1; LoopCounter <= CollectionParameter.Count; LoopCounter++)
                        cmmKernal.Parameters.Add(CollectionParameter[LoopCounter]);
                    WriteLog_Parameter(cmmKernal, strMethodName, logger);
                    cmmKernal.ExecuteNonQuery();
                    cmmKernal.Parameters.Clear();
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(string.Format("{0}\r\n{1}", strSQL, strParameterCommandText), obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// Runs statements once per lot of a batch: statements containing "=?" or "?," execute for
        /// each LotNo with that lot bound in place of "?", others run once. All executions share
        /// one transaction with monitor limits and audit rows.
        /// </summary>
        public static void ExecuteSQLNoneQuery_Batch(string strDatabaseType, string strConnectionString, Collection CollectionSQL, string BatchSerial = "", DataTable dtBatchLot = null)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            obvaBex.MESLog logger = null;
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName);
                IDataParameterCollection parameters;
                // Lots are read from tblWIPLotState whenever BatchSerial is given or no usable
                // dtBatchLot was passed, so a supplied table is used only when BatchSerial is
                // empty.
                if (BatchSerial != "" || dtBatchLot == null || dtBatchLot.Rows.Count == 0)
                {
                    string strBatchSQL = "Select LotNo From tblWIPLotState Where BatchSerial='" + ChkSingleQuation(BatchSerial) + "'";
                    DataSet dsBatch = new DataSet();
                    // The lot query runs on the monitor connection through the DataSet overload,
                    // which stores rows in the table named "BatchLot".
                    ExecuteSQLQuery_Adapter(strBatchSQL, dsBatch, "BatchLot", cnnTemp);
                    dtBatchLot = dsBatch.Tables["BatchLot"];
                }
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;
                parameters = cmmKernal.Parameters;

                if (strDatabaseType == "oracle")
                {
                    int intIndex = 0;
                    foreach (object item in CollectionSQL)
                    {
                        strSQL = item.ToString();
                        intIndex++;
                        intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                        strTableName = colTableName[intIndex].ToString();
                        cmmKernal.Parameters.Clear();
                        // Placeholder detection is a case-insensitive text search for "=?" or
                        // "?,"; a statement with neither runs once.
                        if (Strings.InStr(strSQL, "=?", CompareMethod.Text) > 0 || Strings.InStr(strSQL, "?,", CompareMethod.Text) > 0)
                        {
                            for (int intRow = 0; intRow <= dtBatchLot.Rows.Count - 1; intRow++)
                            {
                                parameters.Clear();
                                // Oracle branch: every "?" becomes ":Batch", all bound to the same
                                // lot value, and the text skips SQLCommandTuning. After the first
                                // lot strSQL holds no "?", so later replaces change nothing.
                                strSQL = Strings.Replace(strSQL, "?", ":Batch", 1, -1, CompareMethod.Binary);
                                parameters.Add(new OracleParameter(":Batch", dtBatchLot.Rows[intRow]["LotNo"]));
                                cmmKernal.CommandText = strSQL;
                                WriteLog_Parameter(cmmKernal, strMethodName, logger);
                                intAffectRows = cmmKernal.ExecuteNonQuery();
                                parameters.Clear();
                                cmmKernal.Parameters.Clear();
                                funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                                funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                            }
                        }
                        else
                        {
                            parameters.Clear();
                            cmmKernal.CommandText = strSQL;
                            logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                            intAffectRows = cmmKernal.ExecuteNonQuery();
                            funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                            funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                        }
                    }
                }
                else
                {
                    int intIndex = 0;
                    foreach (object item in CollectionSQL)
                    {
                        strSQL = item.ToString();
                        intIndex++;
                        intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                        strTableName = colTableName[intIndex].ToString();
                        if (Strings.InStr(strSQL, "=?", CompareMethod.Text) > 0 || Strings.InStr(strSQL, "?,", CompareMethod.Text) > 0)
                        {
                            for (int intRow = 0; intRow <= dtBatchLot.Rows.Count - 1; intRow++)
                            {
                                parameters.Clear();
                                // Other types tune the statement and turn every "?" into "@Batch";
                                // one parameter is rebuilt for each lot.
                                parameters.Add(new SqlParameter("@Batch", dtBatchLot.Rows[intRow]["LotNo"]));
                                strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                                strSQL = Strings.Replace(strSQL, "?", "@Batch", 1, -1, CompareMethod.Binary);
                                cmmKernal.CommandText = strSQL;
                                WriteLog_Parameter(cmmKernal, strMethodName, logger);
                                intAffectRows = cmmKernal.ExecuteNonQuery();
                                // Each lot's execution is checked and audited on its own, so a
                                // limit applies per lot, not to the batch total.
                                funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                                funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                            }
                        }
                        else
                        {
                            parameters.Clear();
                            strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                            cmmKernal.CommandText = strSQL;
                            logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Info, null, strMethodName);
                            intAffectRows = cmmKernal.ExecuteNonQuery();
                            funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                            funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                        }
                    }
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        /// <summary>
        /// Batch variant with exact expected counts: every lot execution of a per-lot statement
        /// must change exactly the given count unless it is -1. Counts are checked inline instead
        /// of through funChkRowCount, no monitor limits or logger are used, and audit rows are
        /// written directly.
        /// </summary>
        public static void ExecuteSQLNoneQuery_Batch_ChkRowCount(string strDatabaseType, string strConnectionString, Collection CollectionSQL, Collection CollectionSQL_Rows, string BatchSerial = "", DataTable dtBatchLot = null)
        {
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                // Counts must pair one-to-one with statements; mismatched sizes throw 0000-203085
                // before any connection opens.
                if (CollectionSQL.Count != CollectionSQL_Rows.Count)
                    throw new iMESException.MESException("0000-203085", "SQLCommand collection(" + CollectionSQL.Count.ToString() + ") and check affect row collection(" + CollectionSQL_Rows.Count.ToString() + "),count is not balance!");

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                string strSQL;
                long lngSpecifyRows, lngAffectRows;
                IDataParameterCollection parameters;
                DateTime dtStart;
                // Same lot selection rule as ExecuteSQLNoneQuery_Batch, but on the connection that
                // later carries the transaction.
                if (BatchSerial != "" || dtBatchLot == null || dtBatchLot.Rows.Count == 0)
                {
                    string strBatchSQL = "Select LotNo From tblWIPLotState Where BatchSerial='" + ChkSingleQuation(BatchSerial) + "'";
                    DataSet dsBatch = new DataSet();
                    ExecuteSQLQuery_Adapter(strBatchSQL, dsBatch, "BatchLot", cnnTemp);
                    dtBatchLot = dsBatch.Tables["BatchLot"];
                }

                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;
                parameters = cmmKernal.Parameters;

                if (strDatabaseType == "oracle")
                {
                    for (int LoopCounter = 1; LoopCounter <= CollectionSQL.Count; LoopCounter++)
                    {
                        strSQL = CollectionSQL[LoopCounter].ToString();
                        if (Strings.InStr(strSQL, "=?", CompareMethod.Text) > 0 || Strings.InStr(strSQL, "?,", CompareMethod.Text) > 0)
                        {
                            for (int intRow = 0; intRow <= dtBatchLot.Rows.Count - 1; intRow++)
                            {
                                parameters.Clear();
                                // The lot goes into a Char parameter named ":LotNo", and every "?"
                                // in the command text points to it.
                                parameters.Add(new OracleParameter(":LotNo", OracleDbType.Char));
                                ((IDataParameter)parameters[":LotNo"]).Value = dtBatchLot.Rows[intRow]["LotNo"];
                                lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                                cmmKernal.CommandText = Strings.Replace(strSQL, "?", ":LotNo", 1, -1, CompareMethod.Binary);
                                lngAffectRows = cmmKernal.ExecuteNonQuery();
                                // Example: expected 1 and a lot whose update changes 0 rows throws
                                // 0000-200032, and the whole batch is rolled back.
                                if (lngSpecifyRows != -1 && lngSpecifyRows != lngAffectRows)
                                    throw new iMESException.MESException("0000-200032", "The number of affected rows is not expected. Data Not Coincidence!\r\n, Affect rows:" + lngSpecifyRows.ToString() + ", In fact rows:" + lngAffectRows.ToString() + ",\r\n" + strSQL);
                                if (blnTransactionLog)
                                {
                                    intSQLID += 1;
                                    // The audit text replaces "?" with the quoted lot value so the
                                    // stored statement reads on its own; its quotes are doubled
                                    // before insertion.
                                    string strLogSQL = strSQL.Replace("?", "'" + dtBatchLot.Rows[intRow]["LotNo"]?.ToString() + "'");
                                    cmmKernal.CommandText = "Insert Into tblSYSTrans(TransID, SQLID, SQLText) Values('" + strTranID + "'," + intSQLID.ToString() + ",'" + ChkSingleQuation(strLogSQL) + "')";
                                    cmmKernal.ExecuteNonQuery();
                                }
                            }
                        }
                        else
                        {
                            parameters.Clear();
                            lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                            cmmKernal.CommandText = strSQL;
                            lngAffectRows = cmmKernal.ExecuteNonQuery();
                            if (lngSpecifyRows != -1 && lngSpecifyRows != lngAffectRows)
                                throw new iMESException.MESException("0000-200032", "The number of affected rows is not expected. Data Not Coincidence!\r\n, Affect rows:" + lngSpecifyRows.ToString() + ", In fact rows:" + lngAffectRows.ToString() + ",\r\n" + strSQL);
                            if (blnTransactionLog)
                            {
                                intSQLID += 1;
                                cmmKernal.CommandText = "Insert Into tblSYSTrans(TransID, SQLID, SQLText) Values('" + strTranID + "'," + intSQLID.ToString() + ",'" + ChkSingleQuation(strSQL) + "')";
                                cmmKernal.ExecuteNonQuery();
                            }
                        }
                    }
                }
                else
                {
                    for (int LoopCounter = 1; LoopCounter <= CollectionSQL.Count; LoopCounter++)
                    {
                        strSQL = CollectionSQL[LoopCounter].ToString();
                        if (Strings.InStr(strSQL, "=?", CompareMethod.Text) > 0 || Strings.InStr(strSQL, "?,", CompareMethod.Text) > 0)
                        {
                            for (int intRow = 0; intRow <= dtBatchLot.Rows.Count - 1; intRow++)
                            {
                                parameters.Clear();
                                parameters.Add(new SqlParameter("@LotNo", SqlDbType.Char));
                                ((IDataParameter)parameters["@LotNo"]).Value = dtBatchLot.Rows[intRow]["LotNo"];
                                strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                                lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                                cmmKernal.CommandText = Strings.Replace(strSQL, "?", "@LotNo", 1, -1, CompareMethod.Binary);
                                lngAffectRows = cmmKernal.ExecuteNonQuery();
                                if (lngSpecifyRows != -1 && lngSpecifyRows != lngAffectRows)
                                    throw new iMESException.MESException("0000-200032", "The number of affected rows is not expected. Data Not Coincidence!\r\n, Affect rows:" + lngSpecifyRows.ToString() + ", In fact rows:" + lngAffectRows.ToString() + ",\r\n" + strSQL);
                                if (blnTransactionLog)
                                {
                                    intSQLID += 1;
                                    string strLogSQL = strSQL.Replace("?", "'" + dtBatchLot.Rows[intRow]["LotNo"]?.ToString() + "'");
                                    cmmKernal.CommandText = "Insert Into tblSYSTrans(TransID, SQLID, SQLText) Values('" + strTranID + "'," + intSQLID.ToString() + ",'" + ChkSingleQuation(strLogSQL) + "')";
                                    cmmKernal.ExecuteNonQuery();
                                }
                            }
                        }
                        else
                        {
                            parameters.Clear();
                            strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                            lngSpecifyRows = Convert.ToInt64(CollectionSQL_Rows[LoopCounter]);
                            cmmKernal.CommandText = strSQL;
                            lngAffectRows = cmmKernal.ExecuteNonQuery();
                            if (lngSpecifyRows != -1 && lngSpecifyRows != lngAffectRows)
                                throw new iMESException.MESException("0000-200032", "The number of affected rows is not expected. Data Not Coincidence!\r\n, Affect rows:" + lngSpecifyRows.ToString() + ", In fact rows:" + lngAffectRows.ToString() + ",\r\n" + strSQL);
                            // SQL Server only: a plain statement mentioning tblWIPLotState also
                            // writes a tblSYSEventLog row holding the first 950 characters of its
                            // quote-doubled text and the expected count.
                            if (Strings.InStr(strSQL, "tblWIPLotState", CompareMethod.Text) > 0)
                            {
                                string strEventSQL = "Insert into tblSYSEventLog(UserId,ServiceName,RecordDate,KeyField,KeyValue) Values('A','A',GetDate(),'" + Strings.Mid(ChkSingleQuation(strSQL), 1, 950) + "','" + lngSpecifyRows.ToString() + "')";
                                cmmKernal.CommandText = strEventSQL;
                                cmmKernal.ExecuteNonQuery();
                            }
                            if (blnTransactionLog)
                            {
                                intSQLID += 1;
                                cmmKernal.CommandText = "Insert Into tblSYSTrans(TransID, SQLID, SQLText) Values('" + strTranID + "'," + intSQLID.ToString() + ",'" + ChkSingleQuation(strSQL) + "')";
                                cmmKernal.ExecuteNonQuery();
                            }
                        }
                    }
                }

                // 遇到死結時重試 Commit，最多 20 秒
                dtStart = DateTime.Now;
                // Commit is attempted in a loop bounded by 20 elapsed seconds. An exception whose
                // message contains the deadlock text triggers Rollback and another pass; any other
                // exception leaves through the rethrow.
                while ((int)(DateTime.Now - dtStart).TotalSeconds <= 20)
                {
                    try
                    {
                        csnTransaction.Commit();
                        break;
                    }
                    catch (Exception ex)
                    {
                        if (Strings.InStr(ex.Message, "已經被另一個處理序鎖死並造成死結", CompareMethod.Binary) > 0)
                            csnTransaction.Rollback();
                        else
                            throw;
                    }
                }
            }
            catch (Exception ex)
            {
                // Outer failures roll back and rethrow; finally closes the connection through
                // CloseConnection.
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                CloseConnection(cnnTemp);
            }
        }

        private static void funExecuteSQLNoneQuery_Parameter(string strDatabaseType, string strConnectionString, string strCommandText, List<clsDbParameter> parameters, int iChkRowCount, bool blnChkMonitor)
        {
            // Parameterized single-statement write with the same steps as funExecuteSQLNoneQuery:
            // tuning, optional monitor lookup on a separate connection, transaction, row check and
            // audit row. Parameters are attached and their prefixes switched in the text by
            // strDatabaseType.
            string strMethodName = "";
            string strNamespace;
            obvaBex.MESLog logger = null;
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            int intAffectRows = 0;
            int intLimitRows = -1;
            string strTableName = "";
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                funGetCallerMethod(3, out strMethodName, out strNamespace);
                logger = new obvaBex.MESLog(strNamespace, true);
                strCommandText = SQLCommandTuning(strDatabaseType, ref strCommandText);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                if (blnChkMonitor) funDataProtect_Hanlder(cnnTemp, strCommandText, ref intLimitRows, ref strTableName);
                // iChkRowCount above -1 overrides the monitor limit and requires an exact match,
                // as in funExecuteSQLNoneQuery.
                if (iChkRowCount > -1) intLimitRows = iChkRowCount;
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                if (parameters != null)
                {
                    foreach (clsDbParameter parameter in parameters)
                    {
                        if (parameter == null) continue;

                        AddCommandParameter(cmmKernal, parameter);
                        if (strDatabaseType == "oracle")
                            strCommandText = strCommandText.Replace("@" + parameter.Name, ":" + parameter.Name);
                        else if (strDatabaseType == "mssql")
                            strCommandText = strCommandText.Replace(":" + parameter.Name, "@" + parameter.Name);
                    }
                }
                cmmKernal.CommandText = strCommandText;
                // Logs a DECLARE/BEGIN script with parameter values rather than the bare text.
                WriteLog_Parameter(cmmKernal, strMethodName, logger);
                intAffectRows = cmmKernal.ExecuteNonQuery();
                funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strCommandText, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strCommandText, strMethodName, strTranID, cmmKernal);
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strCommandText, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) cmmKernal.Dispose();
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        public static void ExecuteSQLNoneQuery_Parameter(string strDatabaseType, string strConnectionString, string strCommandText, List<clsDbParameter> parameters)
        {
            // Defaults: no expected count (-999) and monitor limits on.
            funExecuteSQLNoneQuery_Parameter(strDatabaseType, strConnectionString, strCommandText, parameters, -999, true);
        }

        public static void ExecuteSQLNoneQuery_Parameter(string strDatabaseType, string strConnectionString, string strCommandText, List<clsDbParameter> parameters, int iChkRowCount, bool blnChkMonitor)
        {
            // Caller-chosen expected count and monitor switch.
            funExecuteSQLNoneQuery_Parameter(strDatabaseType, strConnectionString, strCommandText, parameters, iChkRowCount, blnChkMonitor);
        }

        public static void ExecuteSQLNoneQuery_UPD_Parameter(string strDatabaseType, string strConnectionString, Collection CollectionSQL, List<List<clsDbParameter>> parameters)
        {
            // Runs CollectionSQL in one transaction, binding parameters[i] (zero-based) to the
            // i-th statement. A null or shorter list leaves the remaining statements without
            // parameters; three statements and two lists run the third as plain text.
            IDbConnection cnnTemp = null;
            IDbCommand cmmKernal = null;
            IDbTransaction csnTransaction = null;
            string strSQL = null;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            bool blnTransactionLog = false;
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(strConnectionString);
            int intAffectRows = 0;
            int intLimitRows = 0;
            string strTableName = "";
            Collection colLimitRows = new Collection();
            Collection colTableName = new Collection();
            string strMethodName;
            string strNamespace;
            funGetCallerMethod(2, out strMethodName, out strNamespace);
            obvaBex.MESLog logger = null;
            blnTransactionLog = funGetTransactionLogFlag();
            try
            {
                logger = new obvaBex.MESLog(strNamespace, true);
                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                funDataProtect_Hanlder(cnnTemp, CollectionSQL, colLimitRows, colTableName);
                CloseConnection(cnnTemp);

                cnnTemp = CreateConnection_None(strDataBaseConn, strDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;

                int intIndex = 0;
                foreach (object item in CollectionSQL)
                {
                    strSQL = item.ToString();
                    // The list is picked before intIndex advances, so list 0 goes with the first
                    // statement, while the 1-based limit collections are read after the increment.
                    List<clsDbParameter> sqlParameters = (parameters == null || parameters.Count <= intIndex) ? null : parameters[intIndex];
                    intIndex++;
                    intLimitRows = Convert.ToInt32(colLimitRows[intIndex]);
                    strTableName = colTableName[intIndex].ToString();
                    cmmKernal.Parameters.Clear();
                    strSQL = SQLCommandTuning(strDatabaseType, ref strSQL);
                    if (sqlParameters != null)
                    {
                        foreach (clsDbParameter parameter in sqlParameters)
                        {
                            if (parameter == null) continue;

                            AddCommandParameter(cmmKernal, parameter);
                            if (strDatabaseType == "oracle")
                                strSQL = strSQL.Replace("@" + parameter.Name, ":" + parameter.Name);
                            else if (strDatabaseType == "mssql")
                                strSQL = strSQL.Replace(":" + parameter.Name, "@" + parameter.Name);
                        }
                    }
                    cmmKernal.CommandText = strSQL;
                    WriteLog_Parameter(cmmKernal, strMethodName, logger);
                    intAffectRows = cmmKernal.ExecuteNonQuery();
                    funChkRowCount(blnTransactionLog, strConnectionString, strDatabaseType, strSQL, strMethodName, intAffectRows, intLimitRows, -1, strTableName);
                    funInsertTransactionLog(blnTransactionLog, ref intSQLID, strDatabaseType, strSQL, strMethodName, strTranID, cmmKernal);
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                logger?.WriteLog(strSQL, obvaBex.obvaBexLevel.Fatal, ex, strMethodName);
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                // The transaction is disposed here and the connection closed through
                // CloseConnection.
                if (csnTransaction != null) csnTransaction.Dispose();
                if (cmmKernal != null) cmmKernal.Dispose();
                CloseConnection(cnnTemp);
            }
        }

        #endregion ExecuteSQLNoneQuery

        #region Private - Transaction Method

        /// <summary>
        /// 依 tblSYSDMLMonitor 取得單一 SQL 的筆數上限
        /// </summary>
        private static void funDataProtect_Hanlder(IDbConnection cnnTemp, string SQLText, ref int intLimitRows, ref string TableName)
        {
            // Finds the UPDATE or DELETE target of one statement and its LimitRows from
            // tblSYSDMLMonitor. Statements of any other kind get limit -1 and an empty TableName,
            // meaning no check.
            DataTable dtMonitor = new DataTable();
            string strAction = "";
            string strTargetTable = "";
            TableName = "";
            try
            {
                funDataProtect_Hanlder_GetInfo(SQLText, ref strAction, ref strTargetTable);
                if (string.IsNullOrEmpty(strAction) || string.IsNullOrEmpty(strTargetTable))
                {
                    intLimitRows = -1;
                    return;
                }

                // The table name comes from funDataProtect_Hanlder_GetInfo, already upper-cased.
                string strSQL = "SELECT * FROM tblSYSDMLMonitor WHERE TableName = '" + strTargetTable + "'";
                try
                {
                    // A failed monitor query is ignored and leaves the table empty, so the limit
                    // falls back to -1 instead of blocking the write.
                    ExecuteSQLQuery_Adapter(strSQL, dtMonitor, cnnTemp);
                }
                catch (Exception)
                {
                }
                // Limit -1 also results when the table has no monitor row.
                intLimitRows = funDataProtect_Hanlder_GetLimitRowsCount(dtMonitor, strTargetTable);
                TableName = strTargetTable;
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                if (dtMonitor != null)
                {
                    dtMonitor.Dispose();
                    dtMonitor = null;
                }
            }
        }

        /// <summary>
        /// 依 tblSYSDMLMonitor 取得多筆 SQL 的筆數上限與資料表名稱
        /// </summary>
        private static void funDataProtect_Hanlder(IDbConnection cnnTemp, Collection colSQL, Collection colSQL_LimitRows, Collection colTableName, Collection colSQL_Rows = null)
        {
            // Loads every monitor row once, then fills colSQL_LimitRows and colTableName with one
            // entry per statement in order. The limit collection is cleared first; colTableName is
            // only appended to, so callers pass a fresh one.
            DataTable dtMonitor = new DataTable("SYSDMLMonitor");
            colSQL_LimitRows.Clear();
            try
            {
                string strSQL = "SELECT * FROM tblSYSDMLMonitor WHERE TableName is not null";
                // Unlike the single-statement form, a failing monitor query here propagates to the
                // caller.
                ExecuteSQLQuery_Adapter(strSQL, dtMonitor, cnnTemp);
                for (int LoopCounter = 1; LoopCounter <= colSQL.Count; LoopCounter++)
                {
                    string strCommandText = colSQL[LoopCounter].ToString();
                    string strAction = "";
                    string strTargetTable = "";
                    int intLimitRows = 0;
                    funDataProtect_Hanlder_GetInfo(strCommandText, ref strAction, ref strTargetTable);
                    if (string.IsNullOrEmpty(strAction) || string.IsNullOrEmpty(strTargetTable))
                    {
                        // Statements that are not UPDATE or DELETE get limit -1 and table "N/A",
                        // keeping the caller's 1-based indexes aligned with the statements.
                        colSQL_LimitRows.Add(-1);
                        colTableName.Add("N/A");
                    }
                    else
                    {
                        if (colSQL_Rows != null)
                        {
                            // Caller counts override the monitor: below -1 gives the absolute
                            // value as a cap, above 0 gives that value, and 0 or -1 leave
                            // intLimitRows at 0 so the monitor is consulted. Example: -3 gives cap
                            // 3, 2 gives 2.
                            int intRows = Convert.ToInt32(colSQL_Rows[LoopCounter]);
                            if (intRows < -1)
                                intLimitRows = Math.Abs(intRows);
                            else if (intRows > 0)
                                intLimitRows = intRows;
                        }
                        if (intLimitRows == 0) intLimitRows = funDataProtect_Hanlder_GetLimitRowsCount(dtMonitor, strTargetTable);
                        colSQL_LimitRows.Add(intLimitRows);
                        colTableName.Add(strTargetTable);
                    }
                }
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                if (dtMonitor != null)
                {
                    dtMonitor.Dispose();
                    dtMonitor = null;
                }
            }
        }

        private static void funTransactionLog_ErrHanlder(bool pTransactionLog, string pDatabaseType, string pConnectionString, string pSQLText, string pMethodInfo)
        {
            // Records a failing statement in tblSYSTrans_Error on its own connection and
            // transaction, committed independently, so the record outlasts the caller's rollback.
            // With auditing off it opens and commits an empty transaction.
            IDbConnection cnnTemp = null;
            IDbTransaction csnTransaction = null;
            IDbCommand cmmKernal = null;
            IDataParameter prmKernal;
            string strTranID = System.Guid.NewGuid().ToString();
            int intSQLID = 0;
            string strMessage = "";
            string strDataBaseConn = AppSettings.GetConnectionString_LOB(pConnectionString);

            try
            {
                //1.DB Trans
                cnnTemp = CreateConnection_None(strDataBaseConn, pDatabaseType);
                cmmKernal = CreateCommand(null, cnnTemp);
                cmmKernal.Connection = cnnTemp;
                csnTransaction = cnnTemp.BeginTransaction();
                cmmKernal.Transaction = csnTransaction;
                //2.TransLog
                if (pTransactionLog)
                {
                    intSQLID += 1;
                    if (pDatabaseType == "oracle")
                    {
                        cmmKernal.CommandText = "INSERT INTO tblSYSTrans_Error(TransID, SQLID, SQLText, MethodInfo) "
                                           + "VALUES('" + strTranID + "'," + intSQLID.ToString() + ", :SQLText , '" + pMethodInfo + "')";
                        // The text is bound as a CLOB on Oracle and as NVARCHAR with size -1 (MAX)
                        // on SQL Server so long statements fit; TransID, SQLID and the method name
                        // are inlined as literals.
                        prmKernal = new Oracle.ManagedDataAccess.Client.OracleParameter(":SQLText", Oracle.ManagedDataAccess.Client.OracleDbType.Clob, (object)pSQLText.Length, ParameterDirection.Input);
                        prmKernal.Value = pSQLText;
                        cmmKernal.Parameters.Add(prmKernal);
                        prmKernal = null;
                    }
                    else if (pDatabaseType == "mssql")
                    {
                        cmmKernal.CommandText = "INSERT INTO tblSYSTrans_Error(TransID, SQLID, SQLText, MethodInfo) "
                                           + "VALUES('" + strTranID + "'," + intSQLID.ToString() + ", @SQLText , '" + pMethodInfo + "')";
                        prmKernal = new SqlParameter("@SQLText", SqlDbType.NVarChar, -1, ParameterDirection.Input, false, 0, 0, null, DataRowVersion.Current, pSQLText);
                        cmmKernal.Parameters.Add(prmKernal);
                        prmKernal = null;
                    }
                    cmmKernal.ExecuteNonQuery();
                    cmmKernal.Parameters.Clear();
                }
                csnTransaction.Commit();
            }
            catch (Exception ex)
            {
                if (csnTransaction != null) csnTransaction.Rollback();
                throw;
            }
            finally
            {
                if (csnTransaction != null) csnTransaction = null;
                if (cmmKernal != null) { cmmKernal.Dispose(); cmmKernal = null; }
                if (cnnTemp != null) { cnnTemp.Close(); cnnTemp.Dispose(); }
            }
        }

        private static void funDataProtect_Hanlder_GetInfo(string sql, ref string dmlAction, ref string targetTableName)
        {
            // Tokenizes the upper-cased text on spaces, tabs and line breaks, ignoring anything
            // inside single quotes. The first token equal to UPDATE or DELETE sets the action; the
            // token after it is the table, except that FROM after DELETE is skipped.
            sql = sql.Trim().ToUpper();
            System.Collections.Generic.List<char> endChars = new List<char> { ' ', '\r', '\n', '\t' };
            dmlAction = "";
            targetTableName = "";
            try
            {
                string tmpString = "";
                bool openQuota = false;
                foreach (char item in sql)
                {
                    if (endChars.Contains(item) && !openQuota)
                    {
                        if (!string.IsNullOrEmpty(dmlAction))
                        {
                            // Example: "UPDATE tblLot SET A=1" gives UPDATE and TBLLOT; "DELETE
                            // FROM tblLot WHERE X=1" gives DELETE and TBLLOT.
                            if (dmlAction != "DELETE" || dmlAction == "DELETE" && tmpString != "FROM")
                            {
                                targetTableName = tmpString;
                                break;
                            }
                        }
                        else if (tmpString == "UPDATE" || tmpString == "DELETE") dmlAction = tmpString;

                        tmpString = "";
                    }
                    else if (item == '\'')
                    {
                        // A quote toggles the in-string flag and is itself dropped, so separators
                        // and keywords inside literals never form tokens.
                        openQuota = !openQuota;
                    }
                    else
                    {
                        if (!openQuota) tmpString += item.ToString();
                    }
                }
                // If the text ends right after the table name with no separator, the last token is
                // the table: "DELETE tblLot" gives TBLLOT.
                if (!string.IsNullOrEmpty(dmlAction) && !string.IsNullOrEmpty(tmpString) && string.IsNullOrEmpty(targetTableName)) targetTableName = tmpString;
            }
            catch (Exception ex)
            {
                throw;
            }
            finally { }
        }

        private static int funDataProtect_Hanlder_GetLimitRowsCount(DataTable dtSYSDMLMonitor, string targetTableName)
        {
            // Returns LimitRows of the first monitor row whose TableName matches, or -1 when the
            // table is empty or nothing matches.
            int varReturn = -1;

            try
            {
                if (dtSYSDMLMonitor != null && !dtSYSDMLMonitor.Rows.Count.Equals(0))
                {
                    DataRow[] drArry = null;
                    try
                    {
                        // DataTable.Select is case-insensitive by default, so the upper-cased name
                        // matches mixed-case entries. If the filter expression cannot be parsed,
                        // the lookup falls back to rows with an empty TableName.
                        drArry = dtSYSDMLMonitor.Select("TableName='" + targetTableName + "'");
                    }
                    catch (Exception)
                    {
                        drArry = dtSYSDMLMonitor.Select("TableName=''");
                    }
                    if (drArry.Length != 0)
                        varReturn = Convert.ToInt32(drArry[0]["LimitRows"]);
                }
            }
            catch (Exception ex)
            {
                throw;
            }

            return varReturn;
        }

        /// <summary>
        /// funChkRowCount
        /// </summary>
        /// <param name="blnTransactionLog"></param>
        /// <param name="strConnectionString"></param>
        /// <param name="strDatabaseType"></param>
        /// <param name="strCommandText"></param>
        /// <param name="MethodInfo"></param>
        /// <param name="intAffectRows"></param>
        /// <param name="intLimitRows"></param>
        /// <param name="intSpecifyRows"></param>
        private static void funChkRowCount(bool blnTransactionLog, string strConnectionString, string strDatabaseType, string strCommandText, string MethodInfo, int intAffectRows, int intLimitRows, int intSpecifyRows, string tableName)
        {
            // A check applies only when a limit of 0 or more is set. It fails when an expected
            // count is also set and the rows changed differ from the limit, or when more rows
            // changed than the limit. Example: monitor limit 100 with no expected count fails at
            // 150 rows and passes at 80.
            if ((intLimitRows > -1 && intSpecifyRows > -1 && intAffectRows != intLimitRows) || (intLimitRows > -1 && intAffectRows > intLimitRows) )
            {
                // The failing statement is recorded in tblSYSTrans_Error first, committed
                // separately so it outlasts the rollback that follows the throw.
                funTransactionLog_ErrHanlder(blnTransactionLog, strDatabaseType, strConnectionString, strCommandText, MethodInfo);
                // Codes: 0000-200034 when an expected count was set and nothing changed,
                // 0000-200032 when the count differs from the expectation, otherwise 0000-203105
                // for exceeding the monitor cap.
                if (intSpecifyRows > -1 && intAffectRows == 0)
                    throw new iMESException.MESException("0000-200034", "");
                else if (intLimitRows > -1 && intSpecifyRows > -1)
                    throw new iMESException.MESException("0000-200032", "The number of affected rows is not expected. Data Not Coincidence!\r\n"
                                               + ", Affect rows:" + intSpecifyRows.ToString() + ", In fact rows:" + intAffectRows.ToString() + ",\r\n" + strCommandText);
                else
                    throw new iMESException.MESException("0000-203105", "SQLCommand AffectRows(" + intAffectRows.ToString() + ") exceed expected quantity!\r\n" + "TableName:" + tableName);
            }
        }

        /// <summary>
        /// funGetTransactionLogFlag
        /// </summary>
        /// <returns>bool</returns>
        private static bool funGetTransactionLogFlag()
        {
            // Auditing defaults to off, and any failure reading configuration also counts as off.
            bool varReturn = false;

            try
            {
                AppSettings appSettings = new AppSettings();
                varReturn = appSettings.GetTransactionLog();
            }
            catch (Exception ex)
            {
                varReturn = false;
            }

            return varReturn;
        }

        /// <summary>
        /// funInsertTransactionLog
        /// </summary>
        /// <param name="blnTransactionLog"></param>
        /// <param name="intSQLID"></param>
        /// <param name="strDatabaseType"></param>
        /// <param name="strCommandText"></param>
        /// <param name="MethodInfo"></param>
        /// <param name="strTranID"></param>
        /// <param name="cmmKernal"></param>
        /// <param name="CollectionParameter_CLOB"></param>
        /// <param name="CollectionParameter_BLOB"></param>
        private static void funInsertTransactionLog(bool blnTransactionLog, ref int intSQLID, string strDatabaseType, string strCommandText, string MethodInfo
                                                  , string strTranID, IDbCommand cmmKernal, Collection CollectionParameter_CLOB = null, Collection CollectionParameter_BLOB = null)
        {
            // Writes one audit row for the statement just run, using the caller's command and
            // therefore its transaction. SQLID advances through ref, numbering statements 1, 2, 3
            // within the TransID, and the CLOB and BLOB helpers reuse that SQLID for the
            // statement's parameter values.
            IDataParameter prmKernal = null;

            if (blnTransactionLog)
            {
                // Clearing parameters and replacing CommandText leaves the command changed; every
                // caller sets CommandText again before its next execution.
                cmmKernal.Parameters.Clear();
                intSQLID += 1;
                string strDBPStr = "";
                if (strDatabaseType == "oracle")
                {
                    strDBPStr = ":";
                    // Statement text is bound as a CLOB on Oracle and as NVARCHAR(MAX) on SQL
                    // Server; SQLType is always 2 on this path.
                    prmKernal = new Oracle.ManagedDataAccess.Client.OracleParameter(":SQLText", Oracle.ManagedDataAccess.Client.OracleDbType.Clob, (object)strCommandText.Length, ParameterDirection.Input);
                    prmKernal.Value = strCommandText;
                }
                else if (strDatabaseType == "mssql")
                {
                    strDBPStr = "@";
                    prmKernal = new SqlParameter("@SQLText", SqlDbType.NVarChar, -1, ParameterDirection.Input, false, 0, 0, null, DataRowVersion.Current, strCommandText);
                }

                cmmKernal.CommandText = "Insert Into tblSYSTrans(TransID, SQLID, SQLText,SQLType, MethodInfo) "
                                      + "Values('" + strTranID + "'," + intSQLID.ToString() + "," + strDBPStr + "SQLText,2, '" + MethodInfo + "')";
                cmmKernal.Parameters.Add(prmKernal);
                cmmKernal.ExecuteNonQuery();
                cmmKernal.Parameters.Clear();

                //Parameter L, Only support character field.
                funInsertTransactionLog_CLOB(blnTransactionLog
                                           , intSQLID
                                           , strDatabaseType
                                           , strTranID
                                           , cmmKernal
                                           , CollectionParameter_CLOB);
                //Parameter B, binary field.
                funInsertTransactionLog_BLOB(blnTransactionLog
                                           , intSQLID
                                           , strDatabaseType
                                           , strTranID
                                           , cmmKernal
                                           , CollectionParameter_BLOB);
            }
        }

        private static void funInsertTransactionLog_CLOB(bool blnTransactionLog, int intSQLID, string strDatabaseType, string strTranID, IDbCommand cmmKernal, Collection CollectionParameter)
        {
            IDataParameter prmKernal = null;

            // Adds one tblSYSTrans_CLOB row per parameter, storing its value under the name
            // stripped of ':' and '@'. Items must be OracleParameter or SqlParameter matching the
            // database type, since they are cast directly; a null collection writes nothing.
            if (CollectionParameter == null) return;

            if (blnTransactionLog)
            {
                string strDBPStr = "";
                for (int LoopCounter = 1; LoopCounter <= CollectionParameter.Count; LoopCounter++)
                {
                    cmmKernal.Parameters.Clear();
                    if (strDatabaseType == "oracle")
                    {
                        strDBPStr = ":";
                        // The copy takes the original parameter's Size and Value.
                        prmKernal = new Oracle.ManagedDataAccess.Client.OracleParameter(":PVarchar", Oracle.ManagedDataAccess.Client.OracleDbType.Clob, ((Oracle.ManagedDataAccess.Client.OracleParameter)CollectionParameter[LoopCounter]).Size);
                        prmKernal.Value = ((Oracle.ManagedDataAccess.Client.OracleParameter)CollectionParameter[LoopCounter]).Value;
                    }
                    else if (strDatabaseType == "mssql")
                    {
                        strDBPStr = "@";
                        prmKernal = new SqlParameter("@PVarchar", SqlDbType.NVarChar, ((SqlParameter)CollectionParameter[LoopCounter]).Size, ParameterDirection.Input, false, 0, 0, null, DataRowVersion.Current, ((SqlParameter)CollectionParameter[LoopCounter]).Value);
                    }
                    else throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");

                    cmmKernal.CommandText = "Insert Into tblSYSTrans_CLOB(TransID, SQLID, PName, PVarchar) "
                                          + "Values('" + strTranID + "'," + intSQLID.ToString() + ",'" + ((DbParameter)CollectionParameter[LoopCounter]).ParameterName.ToString().TrimStart(':', '@') + "'," + strDBPStr + "PVarchar)";
                    cmmKernal.Parameters.Add(prmKernal);
                    cmmKernal.ExecuteNonQuery();
                    cmmKernal.Parameters.Clear();
                }
            }
        }

        private static void funInsertTransactionLog_BLOB(bool blnTransactionLog, int intSQLID, string strDatabaseType, string strTranID, IDbCommand cmmKernal, Collection CollectionParameter)
        {
            IDataParameter prmKernal = null;

            // Same as funInsertTransactionLog_CLOB for binary values, writing
            // tblSYSTrans_AttachFile rows under the statement's SQLID.
            if (CollectionParameter == null) return;

            if (blnTransactionLog)
            {
                string strDBPStr = "";
                for (int LoopCounter = 1; LoopCounter <= CollectionParameter.Count; LoopCounter++)
                {
                    if (strDatabaseType == "oracle")
                    {
                        strDBPStr = ":";
                        prmKernal = new Oracle.ManagedDataAccess.Client.OracleParameter(":PBinary", Oracle.ManagedDataAccess.Client.OracleDbType.Blob, ((Oracle.ManagedDataAccess.Client.OracleParameter)CollectionParameter[LoopCounter]).Size);
                        prmKernal.Value = ((Oracle.ManagedDataAccess.Client.OracleParameter)CollectionParameter[LoopCounter]).Value;
                    }
                    else if (strDatabaseType == "mssql")
                    {
                        strDBPStr = "@";
                        prmKernal = new SqlParameter("@PBinary", SqlDbType.VarBinary, ((SqlParameter)CollectionParameter[LoopCounter]).Size, ParameterDirection.Input, false, 0, 0, null, DataRowVersion.Current, ((SqlParameter)CollectionParameter[LoopCounter]).Value);
                    }
                    else throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");

                    cmmKernal.CommandText = "Insert Into tblSYSTrans_AttachFile(TransID, SQLID, PName, PBinary) "
                                          + "Values('" + strTranID + "'," + intSQLID.ToString() + ",'" + ((DbParameter)CollectionParameter[LoopCounter]).ParameterName.ToString().TrimStart(':', '@') + "'," + strDBPStr + "PBinary)";
                    cmmKernal.Parameters.Add(prmKernal);
                    cmmKernal.ExecuteNonQuery();
                    cmmKernal.Parameters.Clear();
                }
            }
        }

        #region SQL Param String

        private static void WriteLog_Parameter(IDbCommand cmd, string method, obvaBex.MESLog logger)
        {
            string strParameter = "";
            try
            {
                // Logs a command at Info: with parameters, as a script declaring each one with its
                // value; without parameters, or for other providers, as the bare text. Formatting
                // errors are logged at Error and not rethrown.
                if (cmd == null)
                    return;

                if (cmd is SqlCommand)
                {
                    SqlCommand sqlCommand = cmd as SqlCommand;
                    if (sqlCommand == null || sqlCommand.Parameters == null || sqlCommand.Parameters.Count <= 0)
                    {
                        logger?.WriteLog(cmd.CommandText, obvaBex.obvaBexLevel.Info, null, method);
                        return;
                    }
                    strParameter = WriteLog_MS_Parameter(sqlCommand);
                }
                else if (cmd is Oracle.ManagedDataAccess.Client.OracleCommand)
                {
                    Oracle.ManagedDataAccess.Client.OracleCommand oracleCommand = cmd as Oracle.ManagedDataAccess.Client.OracleCommand;
                    if (oracleCommand == null || oracleCommand.Parameters == null || oracleCommand.Parameters.Count <= 0)
                    {
                        logger?.WriteLog(cmd.CommandText, obvaBex.obvaBexLevel.Info, null, method);
                        return;
                    }
                    strParameter = WriteLog_ORA_Parameter(oracleCommand);
                }
                else
                {
                    logger?.WriteLog(cmd.CommandText, obvaBex.obvaBexLevel.Info, null, method);
                    return;
                }

                logger?.WriteLog(strParameter, obvaBex.obvaBexLevel.Info, null, method);
            }
            catch (Exception ex)
            {
                logger?.WriteLog(cmd.CommandText, obvaBex.obvaBexLevel.Error, ex, method);
            }
        }

        private static string WriteLog_MS_Parameter(SqlCommand cmd)
        {
            // Builds a T-SQL block: DECLARE, one "name type = value" per parameter separated by
            // commas and line breaks, BEGIN, the command text with a semicolon added if missing,
            // then END. Example: @LotNo as NVarChar with value L1 gives "@LotNo varchar(max) =
            // 'L1'".
            string rtnValue = "DECLARE\r\n";
            try
            {
                for (int i = 0; i <= cmd.Parameters.Count - 1; i++)
                {
                    SqlParameter p = cmd.Parameters[i];
                    rtnValue += (p.ParameterName + " " + GetDBDataType(p.SqlDbType) + " = " + GetDBValue("mssql", p.Value));

                    if (i != cmd.Parameters.Count - 1)
                        rtnValue += " ,\r\n";
                }

                rtnValue += ("\r\nBEGIN\r\n" + cmd.CommandText);
                if (!rtnValue.TrimEnd(' ').EndsWith(";")) rtnValue += ";";
                rtnValue += "\r\nEND";

                return rtnValue;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        private static string WriteLog_ORA_Parameter(Oracle.ManagedDataAccess.Client.OracleCommand cmd)
        {
            // Builds a PL/SQL block declaring each parameter as "name type := value;" with the
            // leading ':' stripped, then BEGIN, the command text and END;.
            string rtnValue = "DECLARE\r\n";
            try
            {
                string cmmText = cmd.CommandText;
                for (int i = 0; i <= cmd.Parameters.Count - 1; i++)
                {
                    Oracle.ManagedDataAccess.Client.OracleParameter p = cmd.Parameters[i] as Oracle.ManagedDataAccess.Client.OracleParameter;
                    rtnValue += p.ParameterName.TrimStart(' ').TrimStart(':') + " " + GetDBDataType(p.OracleDbType) + " := " + GetDBValue("oracle", p.Value) + ";\r\n";
                    // The first ':' in front of each parameter name in the text is removed, so the
                    // statement refers to the declared variable; later occurrences of the same
                    // name keep their colon. Example: ":LotNo" becomes "LotNo".
                    if (p.ParameterName.StartsWith(":"))
                    {
                        int dix = cmmText.IndexOf(p.ParameterName);
                        if (dix >= 0) cmmText = cmmText.Remove(dix, 1);
                    }
                    else
                    {
                        int dix = cmmText.IndexOf(":" + p.ParameterName);
                        if (dix >= 0) cmmText = cmmText.Remove(dix, 1);
                    }
                }

                rtnValue += ("\r\nBEGIN\r\n" + cmmText);
                if (!rtnValue.TrimEnd(' ').EndsWith(";")) rtnValue += ";";
                rtnValue += "\r\nEND;";

                return rtnValue;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        private static string GetDBDataType(Enum dbDataType)
        {
            try
            {
                // Maps provider types to display names used only in the logged script; any type
                // not listed, and any other enum, gives "unsupper".
                if (dbDataType is SqlDbType)
                {
                    switch ((SqlDbType)dbDataType)
                    {
                        case SqlDbType.Binary:
                        case SqlDbType.Image:
                        case SqlDbType.VarBinary:
                            return "varbinary(MAX)";

                        case SqlDbType.Bit:
                            return "bit";

                        case SqlDbType.Decimal:
                        case SqlDbType.Float:
                        case SqlDbType.Real:
                            return "numeric(38,15)";

                        case SqlDbType.BigInt:
                        case SqlDbType.Int:
                        case SqlDbType.SmallInt:
                        case SqlDbType.TinyInt:
                            return "bigint";

                        case SqlDbType.Money:
                        case SqlDbType.SmallMoney:
                            return "money";

                        case SqlDbType.Char:
                        case SqlDbType.NChar:
                        case SqlDbType.NText:
                        case SqlDbType.NVarChar:
                        case SqlDbType.Text:
                        case SqlDbType.VarChar:
                            return "varchar(max)";

                        case SqlDbType.UniqueIdentifier:
                        case SqlDbType.Timestamp:
                        case SqlDbType.Variant:
                        case SqlDbType.Xml:
                        case SqlDbType.Udt:
                        case SqlDbType.Structured:
                            return "unsupper";

                        case SqlDbType.DateTime:
                        case SqlDbType.SmallDateTime:
                        case SqlDbType.Date:
                        case SqlDbType.Time:
                        case SqlDbType.DateTime2:
                        case SqlDbType.DateTimeOffset:
                            return "datetime";
                    }
                }
                else if (dbDataType is Oracle.ManagedDataAccess.Client.OracleDbType)
                {
                    switch ((Oracle.ManagedDataAccess.Client.OracleDbType)dbDataType)
                    {
                        case Oracle.ManagedDataAccess.Client.OracleDbType.BFile:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.Blob:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.LongRaw:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.Raw:
                            return "unsupper";

                        case Oracle.ManagedDataAccess.Client.OracleDbType.Char:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.NChar:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.NVarchar2:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.Varchar2:
                            return "varchar(8000)";

                        case Oracle.ManagedDataAccess.Client.OracleDbType.Clob:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.NClob:
                            return "clob";

                        case Oracle.ManagedDataAccess.Client.OracleDbType.Date:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.TimeStamp:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.TimeStampLTZ:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.TimeStampTZ:
                            return "date";

                        case Oracle.ManagedDataAccess.Client.OracleDbType.Byte:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.Int16:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.Int32:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.Int64:
                            return "int";

                        case Oracle.ManagedDataAccess.Client.OracleDbType.Decimal:
                        case Oracle.ManagedDataAccess.Client.OracleDbType.Double:
                            return "number(38,15)";
                    }
                }

                return "unsupper";
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        private static string GetDBValue(string strDatabaseType, object val)
        {
            try
            {
                // Formats a value as a literal for the logged script. Byte arrays become quoted
                // uppercase hex ({ 0x0A, 0xFF } gives '0AFF'), dates use yyyy/MM/dd HH:mm:ss
                // wrapped in TO_DATE on Oracle, null gives null, and anything else is quoted
                // ToString text, so 5 gives '5' and DBNull gives ''.
                if (val is byte[])
                {
                    byte[] bytes = (val as byte[]);
                    StringBuilder sb = new StringBuilder(bytes.Length * 2);
                    foreach (byte b in bytes) sb.AppendFormat("{0:X2}", b);
                    return "'" + sb.ToString() + "'";
                }
                else if (val is DateTime)
                {
                    DateTime v = Convert.ToDateTime(val);
                    if (strDatabaseType == "oracle")
                        return "TO_DATE('" + v.ToString("yyyy/MM/dd HH:mm:ss") + "' , 'YYYY/MM/DD HH24:MI:SS')";
                    else
                        return "'" + v.ToString("yyyy/MM/dd HH:mm:ss") + "'";
                }
                else if (val == null)
                {
                    return "null";
                }
                else
                {
                    return "'" + val.ToString() + "'";
                }
            }
            catch (Exception ex)
            {
                // Formatting errors produce the text null instead of failing the log.
                return "null";
            }
        }

        #endregion SQL Param String

        #endregion private Transaction Method


        #region private AppSettings Method

        /// <summary>
        /// funGetQuerySQLTuning
        /// </summary>
        /// <returns>bool</returns>
        private static bool funGetQuerySQLTuning()
        {
            // Query rewriting is off unless configuration enables it; a configuration error also
            // leaves it off.
            bool varReturn = false;

            try
            {
                AppSettings appSettings = new AppSettings();
                varReturn = appSettings.GetQuerySQLTuning();
            }
            catch (Exception ex)
            {
                varReturn = false;
            }

            return varReturn;
        }

        /// <summary>
        /// 取得連線字串連結線，亦會自動做連線字串解密
        /// </summary>
        private static string funGetConnectionString(string key)
        {
            string varReturn = null;

            try
            {
                // Both the connection key and the password key must exist, for example
                // "ERPConnectionString" and "ERPDatabasePassword" for key "ERP"; the pair goes to
                // AppSettings.GetConnectionString_DY. A missing key throws 0000-200091 naming the
                // connection key.
                string strKeyConn = key + KEY_CONN;
                string strKeyType = key + KEY_TYPE;
                string strKeyPwd = key + KEY_PWD;
                AppSettings appSettings = new AppSettings();
                if (appSettings.Contains(strKeyConn) && appSettings.Contains(strKeyPwd))
                    varReturn = appSettings.GetConnectionString_DY(strKeyConn, strKeyPwd);
                else
                    throw new iMESException.MESException("0000-200091", strKeyConn + " [%SETTING NOT FOUND%]");
            }
            catch (Exception ex)
            {
                throw;
            }

            return varReturn;
        }

        /// <summary>
        /// 取得系統資料庫類型
        /// </summary>
        private static string funGetDataBaseType(string key)
        {
            string varReturn = "";

            try
            {
                // Reads key + "DatabaseType" and throws 0000-200091 when it is absent; the value
                // decides which provider classes callers build.
                string strKeyType = key + KEY_TYPE;
                AppSettings appSettings = new AppSettings();
                if (appSettings.Contains(strKeyType))
                    varReturn = appSettings.GetDataBaseType_DY(strKeyType);
                else
                    throw new iMESException.MESException("0000-200091", strKeyType + " [%SETTING NOT FOUND%]");
            }
            catch (Exception ex)
            {
                throw;
            }

            return varReturn;
        }

        #endregion private AppSettings Method

        #region private Utility Method

        /// <summary>
        /// funNewDbConntion
        /// </summary>
        /// <param name="dbtype"></param>
        /// <returns>IDbConnection</returns>
        private static IDbConnection funNewDbConntion(string dbtype)
        {
            IDbConnection cnnTemp;
            try
            {
                // Creates an unopened connection for "oracle" or "mssql" only; OleDb connections
                // are never created here, so OleDb branches elsewhere apply only to connections
                // callers open themselves.
                if (dbtype == "oracle")
                {
                    cnnTemp = new Oracle.ManagedDataAccess.Client.OracleConnection();
                }
                else if (dbtype == "mssql")
                {
                    cnnTemp = new SqlConnection();
                }
                else
                {
                    throw new iMESException.MESException("0000-200015", "Database not support,only support Oracle & SQL !");
                }

            }
            catch (Exception ex)
            {
                throw;
            }

            return cnnTemp;
        }

        /// <summary>
        /// 因為舊有 funChkDataExists 是基於 tblSYSFieldMapping 來獲取欄位類型，但 OleDb/MS SQL 可以借用 GetSchema 來直接獲取欄位型態
        /// 所以做一個類型的轉換，讓之前的程式得以適用。
        /// </summary>
        /// <param name="dt"></param>
        private static void funGetSchemaChangeColumnName(DataTable dt)
        {
            if (dt == null) return;

            // Renames provider-specific schema columns to one set of names: OWNER to
            // TABLE_CATALOG, TYPE to TABLE_TYPE when TABLE_NAME exists, DATATYPE to DATA_TYPE when
            // COLUMN_NAME exists.
            if (dt.Columns.Contains("OWNER")) dt.Columns["OWNER"].ColumnName = "TABLE_CATALOG";
            if (dt.Columns.Contains("TABLE_NAME") && dt.Columns.Contains("TYPE")) dt.Columns["TYPE"].ColumnName = "TABLE_TYPE";
            if (dt.Columns.Contains("COLUMN_NAME") && dt.Columns.Contains("DATATYPE")) dt.Columns["DATATYPE"].ColumnName = "DATA_TYPE";

            if (dt.Columns.Contains("COLUMN_NAME"))
            {
                //IS_NULLABLE
                dt.Columns.Add("MES_TMP_NULLABLE", typeof(bool));
                // Column tables get IS_NULLABLE as a boolean. Oracle's NULLABLE holds "Y" or "N"
                // and SQL Server's IS_NULLABLE holds "YES" or "NO"; whichever exists is read, true
                // for the yes value.
                string nullable = "NULLABLE";//oracle
                string N = "Y";//oracle
                if (dt.Columns.Contains("IS_NULLABLE")) { nullable = "IS_NULLABLE"; N = "YES"; }//mssql
                foreach (DataRow dr in dt.Rows) if (dr[nullable].ToString() == N)
                        dr["MES_TMP_NULLABLE"] = true;
                    else dr["MES_TMP_NULLABLE"] = false;
                // A new column is filled and renamed because a DataColumn's type cannot change
                // once it holds data; the original is removed first so its name is free.
                dt.Columns.Remove(nullable);
                dt.Columns["MES_TMP_NULLABLE"].ColumnName = "IS_NULLABLE";
            }

            funGetSchemaChangeDataType(dt);
        }


        /// <summary>
        /// 因為舊有 funChkDataExists 是基於 tblSYSFieldMapping 來獲取欄位類型，但 OleDb/MS SQL 可以借用 GetSchema 來直接獲取欄位型態
        /// 所以做一個類型的轉換，讓之前的程式得以適用。
        /// </summary>
        /// <param name="dt"></param>
        private static void funGetSchemaChangeDataType(DataTable dt)
        {
            // Type names are upper-cased and looked up in this table; a name not listed, such as
            // SQL Server's int, becomes -1. The integer column replaces DATA_TYPE the same way
            // IS_NULLABLE is replaced.
            Dictionary<string, int> _dataTypeMap = new Dictionary<string, int>()
            {   //SQL
                { "CHAR", 129 },//dbmCHAR,
                { "VARCHAR", 129 },//dbmCHAR,
                { "VARCHAR2", 129 },//dbmCHAR,
                { "NCHAR", 130 },//dbmMEMO,
                { "NVARCHAR", 130 },//dbmMEMO,
                { "NVARCHAR2", 130 },//dbmMEMO,
                { "LONG", 130 },//dbmMEMO,
                { "CLOB", 130 },//dbmMEMO,
                { "NUMBER", 131 },//dbmINT,
                { "NUMERIC", 131 },//dbmINT,
                { "DATE", 135 },//dbmDATETIME,
                { "DATETIME", 135 },//dbmDATETIME,
                { "VARBINARY", 128 },//dbmBINARY,
                { "BLOB", 128 },//dbmBINARY,
            };

            if (dt.Columns.Contains("DATA_TYPE"))
            {
                //DATA_TYPE
                dt.Columns.Add("MES_TMP_DATATYPE", typeof(int));
                foreach (DataRow dr in dt.Rows)
                {
                    string v = dr["DATA_TYPE"].ToString().ToUpper();
                    if (_dataTypeMap.ContainsKey(v))
                        dr["MES_TMP_DATATYPE"] = _dataTypeMap[v];
                    else
                        dr["MES_TMP_DATATYPE"] = -1;
                }
                dt.Columns.Remove("DATA_TYPE");
                dt.Columns["MES_TMP_DATATYPE"].ColumnName = "DATA_TYPE";
            }
        }

        /// <summary>
        /// 取得呼叫端的方法名稱與命名空間
        /// </summary>
        /// <param name="frameLevel"></param>
        /// <param name="methodName"></param>
        /// <param name="m_namespace"></param>
        private static void funGetCallerMethod(int frameLevel, out string methodName, out string m_namespace)
        {
            string strMethodName = "";
            // frameLevel counts frames from this method: 1 is its caller, 2 the caller's caller.
            StackTrace trace = new StackTrace(true);
            MethodBase method = trace.GetFrame(frameLevel).GetMethod();

            // The label joins namespace, type and method with dots and keeps only the last 100
            // characters when longer, so the method name survives truncation.
            strMethodName = method.DeclaringType.Namespace + "." + method.DeclaringType.Name + "." + method.Name;

            //limit length
            if (strMethodName.Length > 100)
                strMethodName = strMethodName.Substring(strMethodName.Length - 100);

            methodName = strMethodName;
            // The namespace alone names the logger in the write paths.
            m_namespace = method.DeclaringType.Namespace;
        }

        /// <summary>
        /// 取得DbCommand TimeOut Config 參數
        /// funGetDbCommandTimeout
        /// </summary>
        private static int funGetDbCommandTimeout()
        {
            // Starts at 30 seconds and uses DbCommandTimeout from configuration only when it
            // parses as an integer: "120" gives 120, while "abc" or a missing key keeps 30.
            int timeout = DBCMD_TIMEOUT;

            try
            {
                AppSettings appSettings = new AppSettings();
                if (int.TryParse(appSettings["DbCommandTimeout"]?.ToString(), out int tmp))
                    timeout = tmp;
            }
            catch (Exception ex)
            { }

            return timeout;
        }

        #endregion private Utility Method
    }
}
