/*
 * Runs plain-text SQL against an OLE DB database through one OleDbConnection, one OleDbDataAdapter
 * and one OleDbCommand that every call reuses, so command text, parameters, connection and
 * transaction are shared between calls. The connection string is taken from the web configuration
 * when the object is built. Outside a transaction each ExecuteNonQuery or GetDataTableBySql call
 * opens and closes the connection itself. BeginTransaction opens it and attaches a transaction to
 * the shared command, and the connection then stays open until Commit or Rollback closes it;
 * Dispose, or the finalizer, releases it.
 */
using System;
using System.Data;
using System.Web;
using System.Data.OleDb;
using System.Collections.Generic;
using System.Data.OracleClient;
using System.Configuration;
using System.Web.Configuration;

namespace Core.DataObject
{
    /// <summary>
    /// 資料存取物件，目前只提供支援SQL語法存取，暫不支援Procedure
    /// </summary>
    public class AccessDataObject : IDisposable
    {

        #region 類別成員定義##
        /// <summary>資料庫連接參數物件</summary>
        protected OleDbConnection AccessConnection;

        protected OleDbDataAdapter AccessDataAdapter;

        /// <summary>
        /// Every call overwrites this command's text and connection, and BeginTransaction sets its
        /// Transaction, so an active transaction also covers queries.
        /// </summary>
        protected OleDbCommand AccessCommand;

        /// <summary>目前使用的交易處理參數物件</summary>
        private OleDbTransaction AccessTransaction;
        #endregion
        #region 資料庫資料存取相關**
        /// <summary>
        /// 建構子，以config檔中指定設定名稱來取得連線資料
        /// 同時，連線物件也會設為同一設定名稱
        /// </summary>
        public AccessDataObject(string paramSettingName, bool paramTemp)
        {
            string connStr = GetConnectionString(paramSettingName);

            AccessConnection = new OleDbConnection(connStr);
            AccessDataAdapter = new OleDbDataAdapter();
            AccessCommand = new OleDbCommand("", AccessConnection);
            // CommandTimeout is in seconds, so a statement may run up to a minute before the
            // provider cancels it.
            AccessCommand.CommandTimeout = 60;
        }

        /// <summary>
        /// Walks the configured connection strings in order and returns the first one that passes
        /// the filters below; with zero or one configured entries, or no match, it returns an empty
        /// string.
        /// </summary>
        private static string GetConnectionString(string paramName)
        {

            ConnectionStringSettingsCollection setting = WebConfigurationManager.ConnectionStrings;
            if (setting != null && setting.Count > 1)
            {
                for (int i = 0; i <= setting.Count - 1; i++)
                {
                    ConnectionStringSettings cSetting = setting[i];
                    // An entry is skipped when a name was asked for and this entry has another
                    // name, when it is named LocalSqlServer, or when its string is blank;
                    // paramName "Main" considers only Main, "" considers every entry, and null,
                    // not being "", matches no named entry.
                    if (paramName != "" && cSetting.Name != paramName
                        || cSetting.Name == "LocalSqlServer"
                        || cSetting.ConnectionString.Trim() == "")
                    {
                        continue;
                    }
                    else if (!string.IsNullOrEmpty(cSetting.ConnectionString)
                            && cSetting.ConnectionString.IndexOf("metadata") < 0)
                    {
                        // A passing entry whose string contains "metadata" (case-sensitive) is not
                        // returned; the loop goes on to later entries.
                        return cSetting.ConnectionString;
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// 解構式
        /// </summary>
        ~AccessDataObject()
        {
            // Dispose calls GC.SuppressFinalize, so this only runs for instances that were never
            // disposed.
            Dispose();
        }

        #region 各種存取方法

        /// <summary>
        /// 執行資料修改的命令，包括新增、修改、刪除等
        /// </summary>
        /// <param name="sql">SQL語法或程式檔名稱</param>
        /// <returns>受影響之資料筆數</returns>
        public int ExecuteNonQuery(string sql)
        {
            return ExecuteNonQuery(sql, null);
        }

        /// <summary>
        /// 執行資料修改的命令，包括新增、修改、刪除等
        /// </summary>
        /// <param name="sql">SQL語法或程式檔名稱</param>
        /// <param name="parameters">SQL語法參數集合</param>
        /// <returns>回傳受影響之資料筆數</returns>
        public int ExecuteNonQuery(string sql, List<IDbDataParameter> parameters)
        {

            // Holds the number of affected rows returned by the command.
            int ret = 0;
            
            try
            {
                // A null or whitespace-only statement throws SqlNotSetException before the
                // connection is touched.
                if (sql == null || sql.Trim().Equals(""))
                    throw new SqlNotSetException();              
      
                // Outside a transaction the connection is closed first so the Open below starts
                // from Closed; opening an already open OleDbConnection throws
                // InvalidOperationException.
                if (AccessTransaction == null && AccessConnection.State == ConnectionState.Open)
                    AccessConnection.Close();
                AccessCommand.Connection = AccessConnection;
                AccessCommand.CommandType = CommandType.Text;
                AccessCommand.CommandText = sql;
                if (parameters != null)
                {
                    AccessCommand.Parameters.Clear();
                    // OLE DB binds text-command parameters by position, so the list order must
                    // follow the ? placeholders in the SQL; names are not used for matching.
                    foreach (IDbDataParameter param in parameters)
                    {
                        // ADO.NET sends SQL NULL only for DBNull.Value, so null values are
                        // replaced; this also changes the caller's parameter objects.
                        if (param.Value == null)
                            param.Value = DBNull.Value;
                        AccessCommand.Parameters.Add(param);
                    }
                }
  
                // Inside a transaction the connection was opened by BeginTransaction and is closed
                // by Commit or Rollback, so it is left alone here.
                if (AccessTransaction == null)
                    AccessConnection.Open();
                // If execution throws outside a transaction the Close below is skipped; the next
                // call on this instance closes it first, as does Dispose.
                ret = AccessCommand.ExecuteNonQuery();
                if (AccessTransaction == null)
                    AccessConnection.Close();
            
            }
            catch (Exception)
            {
                // Errors are always rethrown with their original stack trace, so callers can
                // tell a failure from zero affected rows.
                throw;
            }

            return ret;

        }

        /// <summary>
        /// 取得查詢之資料表
        /// </summary>
        /// <param name="sql">SQL語法或程式檔名稱</param>
        /// <returns>回傳資料表物件</returns>
        public DataTable GetDataTableBySql(string sql)
        {
            return GetDataTableBySql(sql, null);
        }

        /// <summary>
        /// 取得查詢之資料表
        /// </summary>
        /// <param name="sql">SQL語法或程式檔名稱</param>
        /// <param name="parameters">SQL語法參數集合</param>
        /// <returns>回傳資料表物件</returns>
        public DataTable GetDataTableBySql(string sql, List<IDbDataParameter> parameters)
        {

            if (sql == null || sql.Trim().Equals(""))
                throw new SqlNotSetException();  
       
            // Serialises queries, Commit and Rollback on the same instance; ExecuteNonQuery and
            // BeginTransaction do not take this lock.
            lock (this)
            {
                if (AccessTransaction == null && AccessConnection.State == ConnectionState.Open)
                {
                    AccessConnection.Close();
                }
 
                // The shared command becomes the select command on first use, so queries inside a
                // transaction carry the transaction BeginTransaction attached.
                if (AccessDataAdapter.SelectCommand == null)
                    AccessDataAdapter.SelectCommand = AccessCommand;


                AccessDataAdapter.SelectCommand.CommandText = "";


                AccessDataAdapter.SelectCommand.CommandText = sql;
                AccessDataAdapter.SelectCommand.Connection = AccessConnection;
                // Always cleared here so parameters left by an earlier call are not sent with this
                // query.
                if (AccessDataAdapter.SelectCommand.Parameters != null)
                    AccessDataAdapter.SelectCommand.Parameters.Clear();
                
                if (parameters != null)
                {
                    AccessDataAdapter.SelectCommand.Parameters.Clear();
                    foreach (IDbDataParameter param in parameters)
                    {
                        if (param.Value == null)
                            param.Value = DBNull.Value;
                        AccessDataAdapter.SelectCommand.Parameters.Add(param);
                    }
                }
                
                DataSet dataSet = new DataSet();

                try
                {
                    AccessDataAdapter.Fill(dataSet);
                    // Only the first result set is returned; a statement that yields no result set
                    // leaves Tables empty and this indexer throws IndexOutOfRangeException.
                    return dataSet.Tables[0];
                }
                finally
                {
                    dataSet.Dispose();
                    if (AccessTransaction == null && AccessConnection.State == ConnectionState.Open)
                    {
                        AccessConnection.Close();
                    }
                }
                
            }
        }

        /// <summary>
        /// 由指定的 SQL，取得查詢之資料表
        /// </summary>
        /// <param name="sql">SQL語法或程式檔名稱</param>
        /// <param name="startRecord">由目標查詢結果集的哪一筆開始，第一筆為0</param>
        /// <param name="maxRecord">最多回傳幾筆</param>
        /// <param name="srcTable">查詢結果集的暫存名稱</param>
        public DataTable GetDataTableBySql(string sql, int startRecord, int maxRecord, string srcTable)
        {

            if (sql == null || sql.Trim().Equals(""))
                throw new SqlNotSetException();  


            lock (this)
            {
                if (AccessTransaction == null && AccessConnection.State == ConnectionState.Open)
                {
                    AccessConnection.Close();
                }
                AccessCommand.Connection = AccessConnection;
                AccessCommand.CommandType = CommandType.Text;
                AccessCommand.CommandText = sql;
                AccessDataAdapter.SelectCommand = AccessCommand;

                

                DataSet dataSet = new DataSet();

                try
                {
                    // startRecord is zero-based and maxRecord 0 means all rows from there on; for
                    // example 20 and 10 put result rows 20 to 29 into a table named srcTable,
                    // which is then Tables[0].
                    AccessDataAdapter.Fill(dataSet, startRecord, maxRecord, srcTable);
                    return dataSet.Tables[0];
                }
                finally
                {
                    dataSet.Dispose();
                    if (AccessTransaction == null && AccessConnection.State == ConnectionState.Open)
                    {
                        AccessConnection.Close();
                    }
                }
                
            }
        }
        #endregion

        #region 各種資料庫交易處理**

        /// <summary>
        /// 開始處理某項交易
        /// </summary>
        public void BeginTransaction()
        {
            // Only a Closed connection is opened; one already open is reused for the transaction.
            if (AccessConnection.State == ConnectionState.Closed)
            {
                AccessConnection.Open();
            }
            // From here on AccessTransaction is set, so ExecuteNonQuery and both queries skip
            // their own open and close; the caller must end with Commit or Rollback.
            AccessTransaction = AccessConnection.BeginTransaction();
            AccessCommand.Transaction = AccessTransaction;
        }

        /// <summary>
        /// 某項交易成功，進行資料認可
        /// </summary>
        public void Commit()
        {
            lock (this)
            {
                // With no active transaction AccessTransaction is null and this throws
                // NullReferenceException.
                AccessTransaction.Commit();
                if (AccessConnection.State == ConnectionState.Open)
                {
                    AccessConnection.Close();

                }

                AccessTransaction = null;
            }
        }

        /// <summary>
        /// 某項交易失敗，資料回復到交易開始狀態
        /// </summary>
        public void Rollback()
        {
            lock (this)
            {
                // With no active transaction this does nothing, so it can be called on an error
                // path whether or not BeginTransaction ran or Commit already finished.
                if (AccessTransaction != null)
                {
                    AccessTransaction.Rollback();
                    if (AccessConnection.State == ConnectionState.Open)
                    {
                        AccessConnection.Close();
                    }
                    AccessTransaction = null;
                }
            }
        }
        #endregion

        #region 相關資料庫特定實作**
        public IDbConnection Connection
        {
            get
            {
                // Exposes the live connection; opening or closing it from outside changes the
                // state the methods above check.
                return AccessConnection;
            }
        }

        /// <summary>
        /// 以實體資料庫參數建立資料庫存取框架需要之參數物件
        /// </summary>
        /// <returns>回傳系統框架需要之資料庫存取參數物件</returns>
        public IDbDataParameter Base_GetDbParamInstance()
        {
            // Makes an OleDbParameter from a new command on this connection; it belongs to no
            // command until passed to ExecuteNonQuery or GetDataTableBySql.
            return AccessConnection.CreateCommand().CreateParameter();
        }

        /// <summary>
        /// 以指定名稱與值之框架，建立資料庫存取框架需要之參數物件
        /// </summary>
        /// <param name="ParamName">參數名稱</param>
        /// <param name="ParameValue">參數值</param>
        /// <returns>系統框架需要之資料庫存取參數物件</returns>
        public IDbDataParameter Base_GetDbParamInstance(string ParamName, string ParameValue)
        {
            IDbDataParameter paramObj = Base_GetDbParamInstance();
            paramObj.ParameterName = ParamName;
            // The value is stored as a string, so the DbType is inferred as a string type unless
            // the three-argument overload sets one afterwards.
            paramObj.Value = ParameValue;
            return paramObj;
        }

        /// <summary>
        /// 以指定名稱、值與型態之框架，建立資料庫存取框架需要之參數物件
        /// </summary>
        /// <param name="ParamName">參數名稱</param>
        /// <param name="ParameValue">參數值</param>
        /// <param name="paramDbType">參數型態</param>
        /// <returns>系統框架需要之資料庫存取參數物件</returns>
        public IDbDataParameter Base_GetDbParamInstance(string ParamName, string ParameValue, DbType paramDbType)
        {
            IDbDataParameter paramObj = Base_GetDbParamInstance(ParamName, ParameValue);
            paramObj.DbType = paramDbType;
            return paramObj;
        }
        #endregion

        #region IDisposable 成員

        private bool isDisposed;

        public virtual void Dispose()
        {
            if (!isDisposed)
            {
                if (AccessConnection.State == ConnectionState.Open)
                {
                    AccessConnection.Close();
                }
                AccessConnection.Dispose();
            }
            isDisposed = true;
            GC.SuppressFinalize(this);
        }

        #endregion
        #endregion
    }
}
