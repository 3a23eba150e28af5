/*
 * Runs text SQL against one ADO.NET connection, command and data adapter taken from a connection
 * builder, and closes and reopens the shared connection around each call unless a transaction
 * opened by BeginTransaction is pending. Reads can fill DataTables through the adapter, return a
 * live reader, or map rows onto new objects or a JSON array. Rows are matched to properties by
 * column name without regard to case, and string columns are decrypted when their CDOAttribute
 * asks for it. Writes reflect over properties tagged with CDOAttribute to build parameterized
 * INSERT, UPDATE and DELETE statements, encrypt marked string values, and send the statements
 * through a retrying ExecuteNonQuery. The multi-row variants join statements into batches, send a
 * batch once more than 2000 parameters have built up, and run inside a transaction they open
 * themselves when none is pending. Most failures reach the caller as SqlErrorException carrying
 * the SQL text and parameter values.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Collections;
using System.Configuration;
using Npgsql;
using Newtonsoft.Json;
using System.Web;
using System.Data.SqlClient;
using System.Web.Configuration;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.IO;
using Core.DataObject.CPO;

namespace Core.DataObject
{
    /// <summary>
    /// One instance owns one connection, one command and one adapter. The shared-command methods
    /// each rewrite that command's connection and text, so calls on the same instance must not
    /// overlap, and several methods lock on the instance for this. MapData and MapDataJson instead
    /// open a fresh connection and command from the stored builder. They therefore never touch the
    /// shared command and do not see a pending transaction.
    /// </summary>
    public class SimpleDataObject : IDataObject, IDisposable
    {

        #region Virtual成員

        /// <summary>
        /// Hook that lets a subclass rewrite the connection settings in place before a builder is
        /// created; the base does nothing. The file-based constructor calls it with mode 1 before
        /// reading the file and with mode 2 after reading it, so an override can tell the stages
        /// apart by paramDecryptionMode. Constructors that take an XML path, or a kind and a
        /// connection string, never call it.
        /// </summary>
        public virtual void ModifyConnectionSeting(ref ConnectionStringSettings paramConnSet, int paramDecryptionMode = 1)
        {
            return;
        }

        #endregion

        #region Protected程式成員

        /// <summary>
        /// The one connection used by the shared-command methods. Outside a transaction each call
        /// closes it first and closes it again when done. GetDataReaderBySql is the exception: it
        /// returns with the connection still open.
        /// </summary>
        protected IDbConnection connection = null;
        /// <summary>
        /// Before each fill or reader call, its SelectCommand is pointed at the shared command.
        /// AppendFillData casts it to SqlDataAdapter and the paged GetDataTableBySql casts it to
        /// DbDataAdapter, so those two need an adapter of that kind.
        /// </summary>
        protected IDbDataAdapter dataAdapter = null;
        /// <summary>
        /// Shared command reused by every text query; BeginTransaction also stores the transaction
        /// on it.
        /// </summary>
        protected IDbCommand command = null;
        protected string Mark = "";

        protected IDataReader Reader = null;

        #endregion

        #region 私有程式成員

        static object UPDATE_FLAG = typeof(SimpleDataObject);
        /// <summary>
        /// Kept so MapData and MapDataJson can create their own connection and command of the same
        /// provider.
        /// </summary>
        private IConnectionBuilder ConnectionBuilder = null;
        /// <summary>
        /// Non-null while a transaction is pending. The query methods then neither open nor close
        /// the connection, because the transaction is bound to that open connection.
        /// </summary>
        private IDbTransaction dbTransaction;
        /// <summary>
        /// Provider kind reported by the builder. The batch methods compare it with "ORACLE", and
        /// for inserts also with "OLEDB", to decide whether to wrap a batch in BEGIN ... END.
        /// </summary>
        string SQL_TYPE = "";
        private bool IsDisposed = false;
        /// <summary>
        /// Tracks whether a transaction is pending. The multi-row methods read it to decide whether
        /// they must open and finish one themselves.
        /// </summary>
        private bool IsTransaction = false;
        /// <summary>
        /// Does the DES and RSA work for encrypted columns in MapData, DataDecryption and
        /// DataEncryption.
        /// </summary>
        Crypto CryptoTemp = new Crypto();
        // Built at first use: the CPK key bundle is needed only by encrypted columns.
        EncryptorKey KEY { get { return key ?? (key = new EncryptorKey(CPK.RPK(), CPK.RIV())); } }
        EncryptorKey key;

        /// <summary>
        /// Copies the connection, adapter, command, mark and provider kind out of the builder;
        /// every constructor ends here. The 60-second timeout is only a starting value.
        /// GetDataTableBySql raises it to 65535, and the reader and append paths set 120. Because
        /// the command is shared, the last value set stays in force for later calls, including
        /// ExecuteNonQuery.
        /// </summary>
        private void SetDataObject(IConnectionBuilder connectionBuilder)
        {
            connection = connectionBuilder.GetConnection();
            dataAdapter = connectionBuilder.GetDataAdapter();
            command = connectionBuilder.GetDbCommand();
            Mark = connectionBuilder.GetMark();
            SQL_TYPE = connectionBuilder.SQL_TYPE();
            command.CommandTimeout = 60;
        }

        #endregion

        #region 建構子

        /// <summary>
        /// Uses the settings the factory returns for an empty name, after the hook has had a chance
        /// to change them.
        /// </summary>
        public SimpleDataObject()
        {
            IsTransaction = false;
            ConnectionStringSettings connSetting = ConnectionBuilderFactory.GetConnectionSettings("");
            ModifyConnectionSeting(ref connSetting);
            ConnectionBuilder = ConnectionBuilderFactory.CreateConnectionBuilder(connSetting);
            SetDataObject(ConnectionBuilder);
        }

        /// <summary>
        /// Looks up the named setting; paramTemp is not read.
        /// </summary>
        public SimpleDataObject(String paramSettingName, bool paramTemp)
        {
            IsTransaction = false;
            ConnectionStringSettings connSetting = ConnectionBuilderFactory.GetConnectionSettings(paramSettingName);

            // A provider name of "FILE", in any letter case, means the connection string is a path
            // to a UTF-8 file. Once the hook has run with mode 2, that file's text must be JSON
            // holding the real provider name and connection string.
            if (connSetting.ProviderName.ToUpper() == "FILE")
            {
                ModifyConnectionSeting(ref connSetting);
                // ReadFile returns null when the path does not exist, so the hook and the JSON
                // step then receive null.
                connSetting.ConnectionString = ReadFile(connSetting.ConnectionString);
                ModifyConnectionSeting(ref connSetting, 2);

                // The JSON must map onto CDOConnectSetting. Its ProviderName and ConnectionString
                // replace the file-pointer values before the builder sees them.
                CDOConnectSetting m_CDOConnectSetting = JsonConvert.DeserializeObject<CDOConnectSetting>(connSetting.ConnectionString);
                connSetting.ProviderName = m_CDOConnectSetting.ProviderName;
                connSetting.ConnectionString = m_CDOConnectSetting.ConnectionString;
            }
            // Runs for every named setting. On the file path the hook therefore runs three times:
            // before reading, after reading, and on the final values.
            ModifyConnectionSeting(ref connSetting);

            ConnectionBuilder = ConnectionBuilderFactory.CreateConnectionBuilder(connSetting);
            SetDataObject(ConnectionBuilder);
        }

        /// <summary>
        /// Lets the hook change the supplied settings object, then builds from it.
        /// </summary>
        public SimpleDataObject(ConnectionStringSettings paramConnSet)
        {
            IsTransaction = false;
            ModifyConnectionSeting(ref paramConnSet);
            ConnectionBuilder = ConnectionBuilderFactory.CreateConnectionBuilder(paramConnSet);
            SetDataObject(ConnectionBuilder);
        }

        /// <summary>
        /// Builds from an XML description at the given path; the hook is not called.
        /// </summary>
        public SimpleDataObject(string newXmlPath)
        {
            IsTransaction = false;
            ConnectionBuilder = ConnectionBuilderFactory.CreateConnectionBuilder(newXmlPath);
            SetDataObject(ConnectionBuilder);
        }

        /// <summary>
        /// Builds from a database kind and a raw connection string; the hook is not called.
        /// </summary>
        public SimpleDataObject(string databaseKind, string connectionString)
        {
            IsTransaction = false;
            ConnectionBuilder = ConnectionBuilderFactory.CreateConnectionBuilder(databaseKind, connectionString);
            SetDataObject(ConnectionBuilder);
        }

        /// <summary>
        /// Runs only when Dispose was never called, because Dispose suppresses finalization.
        /// </summary>
        ~SimpleDataObject()
        {
            Dispose();
            IsTransaction = false;
        }

        #endregion

        #region 讀取
        /// <summary>
        /// Returns the whole file as text, or null when the file is missing instead of throwing.
        /// Each line is appended with Environment.NewLine, so the result ends with a line break
        /// even if the file did not. The finally block closes the reader on both success and
        /// failure.
        /// </summary>
        string ReadFile(string paramFilePath)
        {
            StreamReader reader = null; ;
            StringBuilder mSB = new StringBuilder();
            try
            {
                if (!File.Exists(paramFilePath)) return null;
                reader = new StreamReader(paramFilePath, System.Text.Encoding.GetEncoding("UTF-8"));

                while (reader.Peek() >= 0)
                {
                    mSB.AppendLine(reader.ReadLine());
                }

                return mSB.ToString();
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }
                reader = null;
            }
        }
        #endregion

        #region 交易資料

        /// <summary>
        /// Logging hook; the base ignores it. ExecuteNonQuery calls it only when logging is
        /// requested and the app setting SAVE_MAINTAIN_LOG is exactly "true". It passes a null
        /// exception after success, and the exception itself on a failure that is being handled.
        /// </summary>
        protected virtual void OnTransacted(string paramCommandText, List<IDbDataParameter> parameterCollection, Exception paramException)
        {
        }

        /// <summary>
        /// Command(只能套用在 Update、Insert、Delete )需要再把Connection 關掉
        /// 因為它的Command的SQL語法是 Update、Delete、Insert
        /// </summary>
        public int ExecuteNonQuery(string sql)
        {
            // Sends no parameters; logging is on and errors are rethrown as raised.
            return ExecuteNonQuery(sql, null);
        }



        /// <summary>
        /// Command(只能套用在 Update、Insert、Delete )需要再把Connection 關掉
        /// 因為它的Command的SQL語法是 Update、Delete、Insert
        /// </summary>        
        public int ExecuteNonQuery(string sql, List<IDbDataParameter> parameters)
        {
            // Same as the full overload, with logging requested and exceptions rethrown as raised.
            return ExecuteNonQuery(sql, parameters, true);
        }



        /// <summary>
        /// Command(只能套用在 Update、Insert、Delete )需要再把Connection 關掉
        /// 因為它的Command的SQL語法是 Update、Delete、Insert
        /// </summary>
        public int ExecuteNonQuery(string paramSQL, List<IDbDataParameter> parameters, bool paramIsLog, bool paramHandleException = false)
        {
            int iRetCode = 0;

            // Serializes use of the shared command and connection among the locked methods of this
            // instance.
            lock (this)//LockCheck
            {
                try
                {
                    // Blank or null SQL is refused before the connection is touched.
                    if (paramSQL == null || paramSQL.Trim().Equals("")) throw new SqlNotSetException();

                    // Outside a transaction the connection is closed first, so each call starts
                    // from a fresh open. Inside a transaction it must stay open, because the
                    // transaction is bound to it.
                    if (dbTransaction == null)
                    {
                        if (connection.State == ConnectionState.Open)
                        {
                            connection.Close();
                        }
                    }
                    command.Connection = connection;
                    command.CommandType = CommandType.Text;
                    command.CommandText = paramSQL;

                    if (parameters != null)
                    {
                        command.Parameters.Clear();
                        foreach (IDbDataParameter param in parameters)
                        {
                            // Null values are replaced with DBNull.Value on the caller's own
                            // parameter objects, since providers expect DBNull.Value for SQL NULL.
                            // A reused list therefore still holds DBNull afterwards.
                            if (param.Value == null) param.Value = DBNull.Value;
                            command.Parameters.Add(param);
                        }
                    }

                    // Opened only now, after the command is fully set up, and only when no
                    // transaction owns the connection.
                    if (dbTransaction == null)
                    {
                        if (connection.State != ConnectionState.Open)
                        {
                            connection.Open();
                        }
                    }

                    iRetCode = command.ExecuteNonQuery();

                    // Closed right after execution so that this call does not leave the connection
                    // open outside a transaction.
                    if (dbTransaction == null)
                    {
                        if (connection.State == ConnectionState.Open) connection.Close();
                    }

                    if (paramIsLog && ConfigurationManager.AppSettings["SAVE_MAINTAIN_LOG"] == "true") OnTransacted(paramSQL, parameters, null);
                }
                catch (Exception exception)
                {
                    // With paramHandleException false, the exception goes to the caller as raised.
                    // With true, it is logged, the connection is closed outside a transaction, and
                    // ThrowTransactionError rewraps it, so this path also ends in a throw.
                    if (!paramHandleException)
                        throw exception;
                    else
                    {
                        if (paramIsLog && ConfigurationManager.AppSettings["SAVE_MAINTAIN_LOG"] == "true") OnTransacted(paramSQL, parameters, exception);

                        if (dbTransaction == null)
                        {
                            if (connection.State == ConnectionState.Open) connection.Close();
                        }

                        ThrowTransactionError(exception, paramSQL, parameters);
                    }
                }
            }

            return iRetCode;
        }

        /// <summary>
        /// Tries the statement up to paramRepeatCount times, pausing 100 ms after each failure.
        /// Only the third attempt asks for handled exceptions, so its failure arrives as
        /// SqlErrorException with the SQL and parameters. With a count of 3, attempts one and two
        /// fail raw and are retried, and attempt three fails wrapped and is rethrown. A count above
        /// 3 still stops after the third failure, and a count of 0 or less runs nothing and returns
        /// 0.
        /// </summary>
        public int ExecuteNonQuery(string paramCommandText, List<IDbDataParameter> paramParamList, int paramRepeatCount, bool paramIsSaveLog = true)
        {
            int mReturnCount = 0;

            for (int i = 1; i <= paramRepeatCount; i++)
            {
                try
                {
                    // The loop breaks on the first success, so the result is that one call's
                    // affected-row count, never a sum over attempts.
                    mReturnCount = mReturnCount + ExecuteNonQuery(paramCommandText, paramParamList, paramIsSaveLog, i == 3);
                    break;
                }
                catch (Exception ex)
                {
                    System.Threading.Thread.Sleep(100);
                    // When paramRepeatCount is below 3, the final failure is rethrown as it is.
                    if (i == 3 || i == paramRepeatCount) throw ex;
                }
            }

            return mReturnCount;
        }

        /// <summary>
        /// 找出真正的錯誤訊息Stack Trace
        /// </summary>
        /// <param name="ex">擷取到的誤訊息</param>
        /// <param name="paramSql">條列錯誤的交易語法是什麼</param>
        /// <exception cref="SqlErrorException">交易錯誤例外資訊，在錯誤訊息裡面會把交易的語法與交易的參數列出來</exception> 
        public void ThrowTransactionError(Exception ex, string paramSql, List<IDbDataParameter> parameters)
        {
            StringBuilder sb = new StringBuilder();
            if (parameters != null)
            {
                foreach (IDbDataParameter param in parameters)
                {
                    sb.AppendLine(param.ParameterName + ":" + param.Value);
                }
            }

            throw new SqlErrorException("錯誤訊息：\n\r" + ex.Message +
                                        "\n\r交易時發生錯誤－－交易語法\n\r" + paramSql + "\n\r" +
                                        "---------------------\n\r" +
                                        "交易參數\n\r" + sb.ToString(), ex);
        }

        /// <summary>
        /// 從一條SQL語法過來SELECT出DataTable資料之後回傳
        /// </summary>
        /// <param name="paramSql">一條SQL語法</param>
        /// <returns>回傳DataTable資料</returns>
        public DataTable GetDataTableBySql(string paramSql)
        {
            // Passes no parameters.
            return GetDataTableBySql(paramSql, null);
        }

        /// <summary>
        /// 從一條SQL語法過來SELECT出DataTable資料之後回傳
        /// </summary>
        /// <param name="paramSql">一條SQL語法</param>
        /// <returns>回傳DataTable資料</returns>
        public DataTable GetDataTableBySql(string paramSql, List<IDbDataParameter> parameters)
        {
            // The connection is not opened here. DbDataAdapter.Fill opens a closed connection
            // itself and closes it again afterwards, and inside a transaction it uses the already
            // open connection as it is.
            if (paramSql == null || paramSql.Trim().Equals("")) throw new SqlNotSetException();

            if (dbTransaction == null)
            {
                if (connection.State == ConnectionState.Open)
                {
                    connection.Close();
                }
            }
            command.Connection = connection;
            command.CommandType = CommandType.Text;
            command.CommandText = null;
            command.CommandText = paramSql;
            // The previous SelectCommand (the shared command itself) is detached, not disposed:
            // disposing it would drop its connection for every later call.
            if (dataAdapter.SelectCommand != null)
            {
                dataAdapter.SelectCommand = null;
            }

            command.CommandTimeout = 65535;
            dataAdapter.SelectCommand = command;
            if (parameters != null)
            {
                dataAdapter.SelectCommand.Parameters.Clear();
                foreach (IDbDataParameter param in parameters)
                {
                    if (param.Value == null) param.Value = DBNull.Value;
                    dataAdapter.SelectCommand.Parameters.Add(param);
                }
            }
            DataSet ds = new DataSet();
            try
            {
                dataAdapter.Fill(ds);
                // Only the first result table is returned. A statement that yields no result set
                // leaves the DataSet without tables, and the resulting index error is rewrapped
                // like any other failure.
                return ds.Tables[0];
            }
            catch (Exception exception)
            {
                ThrowTransactionError(exception, paramSql, parameters);
                return null;
            }
            finally
            {
                // Outside a transaction the connection is closed whether the fill succeeded or
                // not.
                if (dbTransaction == null)
                {
                    if (connection.State == ConnectionState.Open)
                    {
                        connection.Close();
                    }
                }
            }
        }

        /// <summary>
        /// 只能用在SELECT Mode
        /// </summary>
        public IDataReader GetDataReaderBySql(string paramSql, List<IDbDataParameter> parameters)
        {
            // The returned reader sits on the shared connection, which stays open after return.
            // The caller must finish with the reader before making any other call on this
            // instance, because outside a transaction the next call closes the connection first.
            if (paramSql == null || paramSql.Trim().Equals("")) throw new SqlNotSetException();

            lock (this)
            {
                if (dbTransaction == null)
                {
                    if (connection.State == ConnectionState.Open)
                    {
                        connection.Close();
                    }
                }
                command.Connection = connection;
                command.CommandType = CommandType.Text;
                command.CommandText = null;
                command.CommandText = paramSql;
                if (dataAdapter.SelectCommand != null)
                {
                    dataAdapter.SelectCommand = null;
                }

                command.CommandTimeout = 120;
                dataAdapter.SelectCommand = command;
                if (parameters != null)
                {
                    dataAdapter.SelectCommand.Parameters.Clear();
                    foreach (IDbDataParameter param in parameters)
                    {
                        if (param.Value == null) param.Value = DBNull.Value;
                        dataAdapter.SelectCommand.Parameters.Add(param);
                    }
                }

                // Opened here because ExecuteReader, unlike a fill, needs a connection that is
                // already open.
                if (dbTransaction == null)
                {
                    if (connection.State != ConnectionState.Open)
                    {
                        connection.Open();
                    }
                }

                try
                {
                    // Runs through the adapter's SelectCommand, which is the shared command set
                    // just above.
                    IDataReader idataReader = dataAdapter.SelectCommand.ExecuteReader();
                    return idataReader;
                }
                catch (Exception exception)
                {
                    // On failure the connection is closed outside a transaction, since no reader
                    // will hold it, and then the error is rewrapped.
                    if (dbTransaction == null)
                    {
                        if (connection.State == ConnectionState.Open)
                        {
                            connection.Close();
                        }
                    }
                    ThrowTransactionError(exception, paramSql, parameters);
                    return null;
                }
            }
        }

        public void AppendFillData(ref DataTable paramData, string paramSqlCommand, List<IDbDataParameter> parameters)
        {
            // Rows are added to the caller's table rather than to a new one, so existing rows
            // stay. If the table has a primary key, the fill updates rows with matching keys.
            // Errors reach the caller as raised, not rewrapped.
            if (paramSqlCommand == null || paramSqlCommand.Trim().Equals("")) throw new SqlNotSetException();

            lock (this)
            {
                if (dbTransaction == null)
                {
                    if (connection.State == ConnectionState.Open)
                    {
                        connection.Close();
                    }
                }
                command.Connection = connection;
                command.CommandType = CommandType.Text;
                command.CommandText = null;
                command.CommandText = paramSqlCommand;
                if (dataAdapter.SelectCommand != null)
                {
                    dataAdapter.SelectCommand = null;
                }

                command.CommandTimeout = 120;
                dataAdapter.SelectCommand = command;
                if (parameters != null)
                {
                    dataAdapter.SelectCommand.Parameters.Clear();
                    foreach (IDbDataParameter param in parameters)
                    {
                        if (param.Value == null) param.Value = DBNull.Value;
                        dataAdapter.SelectCommand.Parameters.Add(param);
                    }
                }

                // The cast requires the builder to have produced a SqlDataAdapter; with any other
                // adapter it fails with InvalidCastException. The finally block still closes the
                // connection.
                try
                {
                    ((SqlDataAdapter)dataAdapter).Fill(paramData);
                }
                finally
                {
                    if (dbTransaction == null)
                    {
                        if (connection.State == ConnectionState.Open)
                        {
                            connection.Close();
                        }
                    }
                }

            }
        }

        /// <summary>
        /// 過來SELECT出DataTable資料之後回傳
        /// </summary>
        public DataTable GetDataTableBySql(string sql, int startRecord, int maxRecord, string srcTable)
        {
            // Returns at most maxRecord rows, starting at the zero-based record startRecord, in a
            // table named srcTable. For startRecord 20 and maxRecord 10 the result holds the 21st
            // through 30th rows. The query itself still runs in full. This overload takes no
            // parameter list and does not change the command timeout.
            if (sql == null || sql.Trim().Equals("")) throw new SqlNotSetException();

            lock (this)
            {
                if (dbTransaction == null)
                {
                    if (connection.State == ConnectionState.Open)
                    {
                        connection.Close();
                    }
                }
                command.Connection = connection;
                command.CommandType = CommandType.Text;
                command.CommandText = sql;
                dataAdapter.SelectCommand = command;
                DataSet ds = new DataSet();
                try
                {
                    ((DbDataAdapter)dataAdapter).Fill(ds, startRecord, maxRecord, srcTable);
                    return ds.Tables[0];
                }
                finally
                {
                    ds.Dispose();
                    if (dbTransaction == null)
                    {
                        if (connection.State == ConnectionState.Open)
                        {
                            connection.Close();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Opens the connection if it is closed, starts a transaction on it, and also stores the
        /// transaction on the shared command. Until Commit or Rollback, the shared-command methods
        /// leave the connection open. MapData and MapDataJson keep running on their own
        /// connections, outside this transaction.
        /// </summary>
        public void BeginTransaction()
        {
            if (connection.State == ConnectionState.Closed)
            {
                connection.Open();
            }

            dbTransaction = connection.BeginTransaction();
            command.Transaction = dbTransaction;
            // in sqlcommand the transaction must be set,
            // otherwise there is a exception saying:
            // "Execute requires the command to have a transaction object when the connection assigned to the command is in a pending local transaction.  The Transaction property of the command has not been initialized."

            IsTransaction = true;
        }

        /// <summary>
        /// Must follow BeginTransaction: with no transaction pending, dbTransaction is null and the
        /// call throws. After committing, it closes the connection and clears both transaction
        /// markers, so later calls go back to opening and closing per call.
        /// </summary>
        public void Commit()
        {
            lock (this)
            {
                dbTransaction.Commit();
                if (connection.State == ConnectionState.Open)
                {
                    connection.Close();
                }
                dbTransaction = null;
                IsTransaction = false;
            }
        }

        /// <summary>
        /// Does nothing when no transaction is pending, which lets catch blocks call it without
        /// checking first. The connection is closed even if the rollback itself throws.
        /// </summary>
        public void Rollback()
        {
            lock (this)
            {
                if (dbTransaction != null)
                {
                    try
                    {
                        dbTransaction.Rollback();
                    }
                    finally
                    {
                        if (connection.State == ConnectionState.Open)
                        {
                            connection.Close();
                        }
                    }
                    dbTransaction = null;
                    IsTransaction = false;
                }
            }
        }
        #endregion

        #region property

        /// <summary>
        /// Exposes the shared connection; Base_GetDbParamInstance uses it to make parameters of the
        /// matching provider type.
        /// </summary>
        public IDbConnection Connection
        {
            get { return connection; }
        }

        #endregion

        #region 實作出DisPose這支有著線資源的動作
        /// <summary>
        /// Does its work only once, and later calls only repeat the finalization suppression. It
        /// closes an open connection, ignoring an InvalidOperationException from the close, and
        /// then disposes it. A pending transaction is not committed here.
        /// </summary>
        public virtual void Dispose()
        {
            if (!IsDisposed)
            {
                if (connection != null && connection.State == ConnectionState.Open)
                {
                    try { connection.Close(); }
                    catch (InvalidOperationException) { }
                }

                IsTransaction = false;
                //特別幫Dispose動作設定IsTransaction為false.
                if (connection != null) connection.Dispose();
                //重要，將資源做釋放動作
            }
            IsDisposed = true;
            GC.SuppressFinalize(this);
        }
        #endregion

        #region 客戶端端SQL驅動工作

        public IDbDataParameter Base_GetDbParamInstance()
        {
            // Creates a throwaway command on the shared connection only to obtain a parameter
            // object of that provider's type.
            return Connection.CreateCommand().CreateParameter();
        }

        /// <summary>
        /// A null value is kept as null here. The execute and mapping methods turn it into
        /// DBNull.Value just before running.
        /// </summary>
        public IDbDataParameter Base_GetDbParamInstance(string ParamName, object ParameValue)
        {
            IDbDataParameter paramInstance = Base_GetDbParamInstance();

            paramInstance.ParameterName = ParamName;
            paramInstance.Value = ParameValue;
            return paramInstance;
        }

        /// <summary>
        /// Sets DbType after the value, so the given type replaces whatever the provider would
        /// derive from the value.
        /// </summary>
        public IDbDataParameter Base_GetDbParamInstance(string ParamName, object ParameValue, DbType paramDbType)
        {
            IDbDataParameter paramInstance = Base_GetDbParamInstance(ParamName, ParameValue);
            paramInstance.DbType = paramDbType;
            return paramInstance;
        }

        /// <summary>
        /// Lets callers build placeholders that match the names the submit methods use.
        /// </summary>
        public string GetSqlParamMark()
        {
            return Mark;
        }

        /// <summary>
        /// 取得一個List<T>
        /// </summary>
        public List<T> MapData<T>(string paramSql, List<IDbDataParameter> parameters = null) where T : new()
        {
            // Maps each row onto a new T through a lookup of T's public properties keyed by
            // upper-cased name. Column "username" fills property UserName, while "user_name"
            // matches nothing and is ignored. Only writable properties are set. The query runs on
            // a fresh connection and command from the builder, not the shared ones. Zero rows give
            // null rather than an empty list.
            Type type = typeof(T);
            List<T> mResult = new List<T>();
            Hashtable mPropertyTable = new Hashtable();
            System.Reflection.PropertyInfo[] properties = type.GetProperties();

            foreach (var mProperty in properties)
            {
                // Two properties whose names differ only in case collapse to one entry, and the
                // one enumerated later wins.
                mPropertyTable[mProperty.Name.ToUpper()] = mProperty;
            }

            // Unlike the shared-command methods, a blank SQL here throws a plain Exception with no
            // message.
            if (paramSql == null || paramSql.Trim().Equals("")) throw new Exception();

            using (IDbConnection tempConnection = ConnectionBuilder.GetConnection())
            {
                using (IDbCommand tempCommand = ConnectionBuilder.GetDbCommand())
                {
                    tempCommand.Connection = tempConnection;
                    // The command type is left unset, so the ADO.NET default of text applies.
                    tempCommand.CommandText = paramSql;

                    if (parameters != null)
                    {
                        foreach (IDbDataParameter param in parameters)
                        {
                            if (param.Value == null) param.Value = DBNull.Value;
                            tempCommand.Parameters.Add(param);
                        }
                    }

                    tempConnection.Open();

                    using (IDataReader tempReader = tempCommand.ExecuteReader())
                    {
                        while (tempReader.Read())
                        {
                            try
                            {
                                T mobject = new T();

                                for (int i = 0; i < tempReader.FieldCount; i++)
                                {
                                    System.Reflection.PropertyInfo mPropertyInfo = (System.Reflection.PropertyInfo)mPropertyTable[tempReader.GetName(i).ToUpper()];
                                    if (mPropertyInfo != null && mPropertyInfo.CanWrite)
                                    {
                                        // GetValue returns DBNull for SQL NULL, so such a value
                                        // never counts as a string and is never decrypted.
                                        var mReaderData = tempReader.GetValue(i);

                                        object[] mAttrs = mPropertyInfo.GetCustomAttributes(false);
                                        foreach (var mAttr in mAttrs)
                                        {
                                            // Only an attribute whose type is exactly CDOAttribute
                                            // is honored; a subclass of it fails this equality
                                            // test. The first match ends the scan.
                                            if (mAttr.GetType() == typeof(CDOAttribute))
                                            {
                                                try
                                                {
                                                    // Only string values whose crypto mode is not
                                                    // NonCryption are decrypted. DESCryption uses DES
                                                    // with the values from CPK.DPK() and CPK.DIV(), and
                                                    // any other mode uses RSA with KEY.
                                                    if (((CDOAttribute)mAttr).CryptoMode != ColumnCOFlags.NonCryption && mReaderData.GetType() == typeof(string))
                                                        mReaderData = (((CDOAttribute)mAttr).CryptoMode == ColumnCOFlags.DESCryption)
                                                            ? CryptoTemp.DESDecryption(mReaderData.ToString(), CPK.DPK(), CPK.DIV())
                                                            : (CryptoTemp.RSADecryptor(mReaderData.ToString(), KEY));

                                                }
                                                catch (ArgumentNullException)
                                                {
                                                    // A null or malformed Base64 value is reported on
                                                    // the console and kept as read, so the property
                                                    // receives the undecrypted text. Any other exception
                                                    // ends the whole call.
                                                    Console.WriteLine(string.Format("{0}-Thread ID [{1}]-!!ERROR!!:{2}"
                                                        , DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff")
                                                          , System.Threading.Thread.CurrentThread.ManagedThreadId
                                                          , "Base 64 string is null."));
                                                }
                                                catch (FormatException)
                                                {
                                                    Console.WriteLine(string.Format("{0}-Thread ID [{1}]-!!ERROR!!:{2}"
                                                        , DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff")
                                                          , System.Threading.Thread.CurrentThread.ManagedThreadId
                                                          , "Base 64 string length is not 4 or is not an even multiple of 4."));
                                                }
                                                break;
                                            }
                                        }

                                        // A SQL NULL is set as null. Any other value must already
                                        // be assignable to the property's type, because SetValue
                                        // does no conversion: a decimal column into an int
                                        // property throws and aborts the call.
                                        mPropertyInfo.SetValue(mobject, (tempReader.IsDBNull(i) ? null : mReaderData), null);
                                    }
                                }

                                mResult.Add(mobject);
                            }
                            catch (Exception ex)
                            {
                                throw ex;
                            }
                        }

                        tempReader.Close();
                        tempReader.Dispose();
                    }

                    tempCommand.Dispose();
                }

                tempConnection.Close();
                tempConnection.Dispose();
            }

            // Zero rows give null, so callers must check for null before iterating.
            return (mResult.Count == 0) ? null : mResult;
        }

        public string MapDataJson<T>(string paramSql, List<IDbDataParameter> parameters = null)
            where T : new()
        {
            // Writes one compact JSON object per row into an array. Each member is named after the
            // reader's column name, not the property name, and every column is written whether or
            // not T has a matching property. T only decides which columns to decrypt. For a row
            // with ID 5 and a NULL NAME the output is {"ID":5,"NAME":""}, and no rows give "[]".
            Type type = typeof(T);
            Hashtable mPropertyTable = new Hashtable();
            System.Reflection.PropertyInfo[] properties = type.GetProperties();
            StringBuilder sb = new StringBuilder();
            StringWriter sw = new StringWriter(sb);

            foreach (var mProperty in properties)
            {
                mPropertyTable[mProperty.Name.ToUpper()] = mProperty;
            }

            if (paramSql == null || paramSql.Trim().Equals("")) throw new Exception();

            using (JsonWriter jsonWriter = new JsonTextWriter(sw))
            {
                jsonWriter.Formatting = Newtonsoft.Json.Formatting.None;
                jsonWriter.WriteStartArray();

                using (IDbConnection tempConnection = ConnectionBuilder.GetConnection())
                {
                    using (IDbCommand tempCommand = ConnectionBuilder.GetDbCommand())
                    {
                        tempCommand.Connection = tempConnection;
                        // Carriage returns and line feeds in the SQL become spaces before
                        // execution.
                        tempCommand.CommandText = paramSql.Replace('\n', ' ').Replace('\r', ' ');

                        if (parameters != null)
                        {
                            foreach (IDbDataParameter param in parameters)
                            {
                                if (param.Value == null) param.Value = DBNull.Value;
                                tempCommand.Parameters.Add(param);
                            }
                        }

                        tempConnection.Open();

                        using (IDataReader tempReader = tempCommand.ExecuteReader())
                        {
                            while (tempReader.Read())
                            {
                                jsonWriter.WriteStartObject();

                                for (int i = 0; i < tempReader.FieldCount; i++)
                                {
                                    System.Reflection.PropertyInfo mPropertyInfo = (System.Reflection.PropertyInfo)mPropertyTable[tempReader.GetName(i).ToUpper()];
                                    var mReaderData = tempReader.GetValue(i);

                                    // No CanWrite check is needed, because nothing is written to
                                    // the property; its attributes only decide decryption.
                                    if (mPropertyInfo != null)
                                    {
                                        object[] mAttrs = mPropertyInfo.GetCustomAttributes(false);

                                        foreach (var mAttr in mAttrs)
                                        {
                                            if (mAttr.GetType() == typeof(CDOAttribute))
                                            {
                                                // For an eligible string, the decrypted text
                                                // replaces the value and the attribute scan stops.
                                                // Otherwise the scan goes on over the remaining
                                                // attributes.
                                                if (((CDOAttribute)mAttr).CryptoMode != ColumnCOFlags.NonCryption && mReaderData.GetType() == typeof(string))
                                                {
                                                    mReaderData = DataDecryption(mReaderData, mAttr);
                                                    break;
                                                }                                                    
                                            }
                                        }
                                    }

                                    jsonWriter.WritePropertyName(tempReader.GetName(i));
                                    // SQL NULL is written as an empty string, not as JSON null, so
                                    // a NULL and an empty text value look the same in the output.
                                    jsonWriter.WriteValue(tempReader.IsDBNull(i) ? "" : mReaderData);
                                    mReaderData = null;
                                }

                                jsonWriter.WriteEndObject();
                            }

                            tempReader.Close();
                            tempReader.Dispose();
                        }

                        tempCommand.Dispose();
                    }

                    tempConnection.Close();
                    tempConnection.Dispose();
                }

                jsonWriter.WriteEndArray();
            }

            return sb.ToString();
        }

        /// <summary>
        /// Decrypts with DES for DESCryption and with RSA for any other mode. A null or malformed
        /// Base64 input is logged to the console and returned unchanged; any other exception
        /// propagates to the caller.
        /// </summary>
        object DataDecryption(object paramValue, object paramCDOAttr)
        {
            try
            {
                paramValue = (((CDOAttribute)paramCDOAttr).CryptoMode == ColumnCOFlags.DESCryption) ?
                    CryptoTemp.DESDecryption(paramValue.ToString(), CPK.DPK(), CPK.DIV()) :
                    (CryptoTemp.RSADecryptor(paramValue.ToString(), KEY));
            }
            catch (ArgumentNullException)
            {
                Console.WriteLine(string.Format("{0}-Thread ID [{1}]-!!ERROR!!:{2}"
                    , DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff")
                      , System.Threading.Thread.CurrentThread.ManagedThreadId
                      , "Base 64 string is null."));
            }
            catch (FormatException)
            {
                Console.WriteLine(string.Format("{0}-Thread ID [{1}]-!!ERROR!!:{2}"
                    , DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff")
                      , System.Threading.Thread.CurrentThread.ManagedThreadId
                      , "Base 64 string length is not 4 or is not an even multiple of 4."));
            }

            return paramValue;
        }

        /// <summary>
        /// Encrypts the value's text with DES for DESCryption and with RSA otherwise. On the same
        /// two Base64 errors it logs and returns the original value, which the caller then writes
        /// unencrypted.
        /// </summary>
        object DataEncryption(CDOAttribute paramCDOAttr, object paramValue)
        {
            try
            {
                return (paramCDOAttr.CryptoMode == ColumnCOFlags.DESCryption) ?
                               CryptoTemp.DESEncryption(paramValue.ToString(), CPK.DPK(), CPK.DIV()) :
                               (CryptoTemp.RSAEncryptor(paramValue.ToString(), KEY));
            }
            catch (ArgumentNullException)
            {
                Console.WriteLine(string.Format("{0}-Thread ID [{1}]-!!ERROR!!:{2}"
                    , DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff")
                      , System.Threading.Thread.CurrentThread.ManagedThreadId
                      , "Base 64 string is null."));
            }
            catch (FormatException)
            {
                Console.WriteLine(string.Format("{0}-Thread ID [{1}]-!!ERROR!!:{2}"
                    , DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff")
                      , System.Threading.Thread.CurrentThread.ManagedThreadId
                      , "Base 64 string length is not 4 or is not an even multiple of 4."));
            }

            return paramValue;
        }

        /// <summary>
        /// 插入作業
        /// </summary>
        /// <param name="paramCDO">傳入的CDO物件</param>
        /// <returns>影響到Row的數量</returns>
        public int SubmitInsert<T>(T paramCDO, bool paramIsSaveLog = true)
        {
            // Builds one INSERT from the properties that carry CDOAttribute with DBColumn set, and
            // takes the table name from the first CDOAttribute on the type. A column with
            // UseOracleIdentifier gets "<identifier>.NEXTVAL", one with only UseGuid gets
            // SYS_GUID(), and neither sends a parameter; every other column gets a Mark-prefixed
            // placeholder. With Mark "@", ID on sequence S1 and NAME "Amy", the SQL is "INSERT
            // INTO T ( ID, NAME) VALUES ( S1.NEXTVAL, @NAME)" with one parameter.
            List<IDbDataParameter> mParamList = new List<IDbDataParameter>();

            Type mCDOType = paramCDO.GetType();
            CDOAttribute mCDOAttr = null;
            Object mParameterValue = null;

            StringBuilder mSQL = new StringBuilder();
            string mColumn = "";
            string mParameter = "";
            string mTableName = "";

            try
            {
                //取Table名稱
                foreach (var item in mCDOType.GetCustomAttributes(false))
                {
                    if (item is CDOAttribute)
                    {
                        mCDOAttr = item as CDOAttribute;
                        mTableName = mCDOAttr.TableName;
                        break;
                    }
                }

                //切開成個別每一個欄位
                PropertyInfo[] mAttributes = mCDOType.GetProperties();

                foreach (var attribute in mAttributes)
                {
                    mParameterValue = attribute.GetValue(paramCDO, null);

                    // Because && binds tighter than ||, the check below skips a property when it
                    // has no CDOAttribute, or when its value is null and UseGuid is off. A
                    // sequence column is therefore emitted only when its property holds some
                    // non-null value, even though that value is never sent.
                    mCDOAttr = null;
                    foreach (var item in attribute.GetCustomAttributes(false))
                    {
                        if (item is CDOAttribute)
                        {
                            mCDOAttr = item as CDOAttribute;
                            break;
                        }
                    }

                    //當此欄位資料為空白的時候
                    if (mCDOAttr == null || mParameterValue == null && !mCDOAttr.UseGuid)
                    {
                        continue;
                    }

                    //設定為不是DB欄位的
                    if (!mCDOAttr.DBColumn)
                    {
                        continue;
                    }

                    mColumn += ", " + mCDOAttr.ColumnName;
                    if (String.IsNullOrEmpty(mCDOAttr.UseOracleIdentifier))
                        mParameter += ", " + (mCDOAttr.UseGuid ? "SYS_GUID()" : (Mark + mCDOAttr.ColumnName));
                    else
                        mParameter += ", " + mCDOAttr.UseOracleIdentifier + ".NEXTVAL";

                    //判斷是否需要加密
                    if (mCDOAttr.CryptoMode != ColumnCOFlags.NonCryption && mParameterValue.GetType() == typeof(string) && !mCDOAttr.PrimaryKey)
                    {
                        //加密
                        mParameterValue = DataEncryption(mCDOAttr, mParameterValue);
                    }

                    // Non-key string values with a crypto mode were encrypted just above. Only
                    // columns without UseGuid or a sequence receive a parameter, named exactly
                    // like their placeholder.
                    if (!mCDOAttr.UseGuid && String.IsNullOrEmpty(mCDOAttr.UseOracleIdentifier))
                        mParamList.Add(Base_GetDbParamInstance(Mark + mCDOAttr.ColumnName, mParameterValue));

                }

                mSQL.Length = 0;
                // Substring(1) drops the leading comma of each list. With no eligible column the
                // lists are empty, and Substring throws an error that is rewrapped below.
                mSQL.Append("INSERT INTO " + mTableName + " (" + mColumn.Substring(1) + ") VALUES (" + mParameter.Substring(1) + ")");

                // Sent with up to three attempts through the retrying overload.
                return ExecuteNonQuery(mSQL.ToString(), mParamList, 3, paramIsSaveLog);
            }
            catch (Exception ex)
            {
                // Failures, including a SqlErrorException from the retries, are wrapped once more
                // with the built SQL and parameters.
                ThrowTransactionError(ex, mSQL.ToString(), mParamList);

                return 0;
            }
        }

        public int SubmitMultiInsert<T>(List<T> paramCDOList, bool paramIsSaveLog = true)
        {
            // Appends one INSERT per item, each ending in ";\n", and suffixes placeholders with
            // the item's running index, so rows one and two use @NAME1 and @NAME2. Unlike
            // SubmitInsert, any null property is skipped before its attribute is read, whatever
            // UseGuid says. The table name comes from each item's own type.
            List<IDbDataParameter> ParamList = new List<IDbDataParameter>();
            Type CDOType = null;
            CDOAttribute CDOAttr = null;
            Object ParameterValue = null;
            StringBuilder CommandText = new StringBuilder();
            int ParamIndex = 1;
            int ReturnValue = 0;
            // Captured before anything runs. Only a transaction opened by this call is committed
            // or rolled back here; one opened by the caller is left for the caller to finish.
            bool isStartTransaction = (!IsTransaction);
            string Column = "";
            string Parameter = "";
            string TableName = "";

            try
            {
                if (isStartTransaction) BeginTransaction();

                // The lambda writes to the outer locals, so the statement text, parameter list and
                // index carry from one item to the next until a batch is sent.
                paramCDOList.ForEach(x =>
                {
                    CDOType = x.GetType();

                    foreach (var item in CDOType.GetCustomAttributes(false))
                    {
                        if (item is CDOAttribute)
                        {
                            CDOAttr = item as CDOAttribute;
                            TableName = CDOAttr.TableName;
                            break;
                        }
                    }

                    foreach (var attribute in CDOType.GetProperties())
                    {
                        ParameterValue = attribute.GetValue(x, null);
                        if (ParameterValue == null) { continue;}

                        CDOAttr = null;
                        foreach (var item in attribute.GetCustomAttributes(false))
                        {
                            if (item is CDOAttribute)
                            {
                                CDOAttr = item as CDOAttribute;
                                break;
                            }
                        }

                        if (CDOAttr == null || !CDOAttr.DBColumn) continue;

                        Column = Column + ", " + CDOAttr.ColumnName;
                        if (String.IsNullOrEmpty(CDOAttr.UseOracleIdentifier))
                            Parameter +=  ", " + (CDOAttr.UseGuid ? "SYS_GUID()" : Mark + CDOAttr.ColumnName + ParamIndex.ToString()) ;
                        else
                            Parameter +=  ", " + CDOAttr.UseOracleIdentifier + ".NEXTVAL ";

                        //判斷是否需要加密
                        if (CDOAttr.CryptoMode != ColumnCOFlags.NonCryption && ParameterValue.GetType() == typeof(string) && !CDOAttr.PrimaryKey)
                            ParameterValue = DataEncryption(CDOAttr, ParameterValue);

                        if (!CDOAttr.UseGuid && String.IsNullOrEmpty(CDOAttr.UseOracleIdentifier))
                            ParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + ParamIndex.ToString(), ParameterValue));
                    }

                    CommandText.Append("INSERT INTO " + TableName + " (" + Column.Substring(1) + ") VALUES (" + Parameter.Substring(1) + ");\n");
                    // The check follows each appended row, so a batch can exceed 2000 by that
                    // row's parameters. After sending, the index is set to 0 and then incremented
                    // below, so the next batch numbers from 1 again.
                    if (ParamList.Count > 2000)
                    {
                        // For ORACLE and OLEDB the statements are wrapped in BEGIN ... END so that
                        // several run in one call; other kinds are sent as the joined text. Each
                        // batch gets three attempts, and the counts reported per batch are summed.
                        ReturnValue = ReturnValue + ExecuteNonQuery(((SQL_TYPE == "ORACLE" || SQL_TYPE == "OLEDB") ? "BEGIN \n" : "") + CommandText.ToString() + ((SQL_TYPE == "ORACLE" || SQL_TYPE == "OLEDB") ? " \n END;" : ""), ParamList, 3, paramIsSaveLog);
                        CommandText.Length = 0;
                        ParamList.Clear();
                        ParamIndex = 0;
                    }

                    ParamIndex++;
                    Column = ""; Parameter = "";
                });

                // Sends whatever remains after the last item. An empty list sends nothing, commits
                // and returns 0.
                if (CommandText.Length > 0)
                    ReturnValue = ReturnValue + ExecuteNonQuery(((SQL_TYPE == "ORACLE" || SQL_TYPE == "OLEDB") ? "BEGIN \n" : "") + CommandText.ToString() + ((SQL_TYPE == "ORACLE" || SQL_TYPE == "OLEDB") ? " \n END;" : ""), ParamList, 3, paramIsSaveLog);

                if (isStartTransaction) Commit();

                return ReturnValue;
            }
            catch (Exception ex)
            {
                // On any failure, a transaction opened here is rolled back before rewrapping, and
                // batches already sent inside it are undone with it.
                if (isStartTransaction) Rollback();
                ThrowTransactionError(ex, CommandText.ToString(), ParamList);

                return 0;
            }
        }

        /// <summary>
        /// 更改資料作業
        /// </summary>
        /// <param name="paramCDO">傳入的CDO物件</param>
        /// <param name="paramDBNullColumnName">傳入要設定為null的欄位名稱，例如：REMARN</param>
        /// <returns>影響到Row的數量</returns>
        public int SubmitUpdate<T>(T paramCDO, List<string> paramDBNullColumnName = null, bool paramIsSaveLog = true)
        {
            // Key properties go into the WHERE clause and all others into SET. Without
            // paramDBNullColumnName, null properties are skipped. With it, null properties are
            // kept long enough to be matched by name, case-insensitively against the property
            // name. A listed property is set to NULL even when it holds a value, and unlisted
            // nulls are still skipped.
            List<IDbDataParameter> mParamList = new List<IDbDataParameter>();
            List<IDbDataParameter> mPKParamList = new List<IDbDataParameter>();

            Type mCDOType = paramCDO.GetType();
            CDOAttribute mCDOAttr = null;
            StringBuilder mSQL = new StringBuilder();
            Object mParameterValue = null;
            string mColumn = "";
            string mPKColumn = "";
            string mTableName = "";

            try
            {
                //取Table名稱
                foreach (var item in mCDOType.GetCustomAttributes(false))
                {
                    if (item is CDOAttribute)
                    {
                        mCDOAttr = item as CDOAttribute;
                        mTableName = mCDOAttr.TableName;
                        break;
                    }
                }

                //切開成個別每一個欄位
                PropertyInfo[] mAttributes = mCDOType.GetProperties();

                foreach (var attribute in mAttributes)
                {
                    // 取出欄位值
                    mParameterValue = attribute.GetValue(paramCDO, null);
                    if (mParameterValue == null && paramDBNullColumnName == null) { continue;}

                    // 取得是資料庫中的哪一個欄位
                    mCDOAttr = null;
                    foreach (var item in attribute.GetCustomAttributes(false))
                    {
                        if (item is CDOAttribute)
                        {
                            mCDOAttr = item as CDOAttribute;
                            break;
                        }
                    }
                    if (mCDOAttr == null || !mCDOAttr.DBColumn) continue;

                    if (paramDBNullColumnName != null)
                    {
                        foreach (string mstrColCaption in paramDBNullColumnName)
                        {
                            if (mstrColCaption.ToUpper() != attribute.Name.ToUpper())
                            {
                                continue;
                            }
                            else
                            {
                                mParameterValue = System.DBNull.Value;
                                break;
                            }
                        }
                    }

                    if (mParameterValue == null) { continue; }

                    if (mCDOAttr.PrimaryKey)
                    {
                        // Key values skip the crypto step and are sent as held.
                        mPKColumn += " AND " + mCDOAttr.ColumnName + " = " + Mark + mCDOAttr.ColumnName;
                        mPKParamList.Add(Base_GetDbParamInstance(Mark + mCDOAttr.ColumnName, mParameterValue));
                    }
                    else
                    {
                        mColumn += ", " + mCDOAttr.ColumnName + " = " + Mark + mCDOAttr.ColumnName;

                        //是否需要做加密的動作
                        if (mCDOAttr.CryptoMode != ColumnCOFlags.NonCryption
                            && mParameterValue.GetType() == typeof(string)
                            && !mCDOAttr.PrimaryKey)
                        {
                            mParameterValue = DataEncryption(mCDOAttr, mParameterValue);
                        }
                        mParamList.Add(Base_GetDbParamInstance(Mark + mCDOAttr.ColumnName, mParameterValue));
                    }
                }

                mSQL.Length = 0;
                // The "WHERE 1 = 1" lets each key condition begin with AND. If no key column has a
                // value, the UPDATE is refused.
                if (mPKColumn.Length == 0) throw new Exception("PK欄位：必須要有設定資料!!");
                // Taking properties as ID (key, 7), NAME ("Bo") and REMARK (listed), with Mark
                // "@", the text is "UPDATE T SET  NAME = @NAME, REMARK = @REMARK WHERE 1 = 1  AND
                // ID = @ID". With no non-key value, the SET list is empty and Substring throws,
                // which is rewrapped below.
                mSQL.Append("UPDATE " + mTableName + " SET " + mColumn.Substring(1) + " WHERE 1 = 1 " + mPKColumn + "\n");
                // SET parameters come before key parameters, in the same order as their
                // placeholders in the text, which matters for providers that bind by position.
                mParamList.AddRange(mPKParamList);

                return ExecuteNonQuery(mSQL.ToString(), mParamList, 3, paramIsSaveLog);
            }
            catch (Exception ex)
            {
                ThrowTransactionError(ex, mSQL.ToString(), mParamList);
                return 0;
            }
        }

        public int SubmitMultiUpdate<T>(List<T> paramCDOList, List<string> paramDBNullColumnName = null, bool paramIsSaveLog = true)
        {
            // Builds one UPDATE per item with index-suffixed names, as SubmitMultiInsert does. Key
            // parameters are kept in their own list and join the batch only when it is sent, so a
            // sent list holds every SET parameter of the batch followed by every key parameter.
            List<IDbDataParameter> ParamList = new List<IDbDataParameter>();
            List<IDbDataParameter> PKParamList = new List<IDbDataParameter>();
            Type CDOType = null;
            CDOAttribute CDOAttr = null;
            Object ParameterValue = null;
            StringBuilder CommandText = new StringBuilder();

            int ParamIndex = 1;
            int ReturnValue = 0;
            bool isStartTransaction = (!IsTransaction);
            string Column = "";
            string PKColumn = "";
            string TableName = "";

            try
            {
                if (isStartTransaction) BeginTransaction();

                foreach (T x in paramCDOList)
                {
                    CDOType = x.GetType();
                    CDOAttr = null;

                    foreach (var item in CDOType.GetCustomAttributes(false))
                    {
                        if (item is CDOAttribute)
                        {
                            CDOAttr = item as CDOAttribute;
                            TableName = CDOAttr.TableName;
                            break;
                        }
                    }

                    foreach( var attribute in  CDOType.GetProperties())
                    {
                        ParameterValue = attribute.GetValue(x, null);
                        if (ParameterValue == null && paramDBNullColumnName == null) { continue; }

                        CDOAttr = null;
                        foreach (var item in attribute.GetCustomAttributes(false))
                        {
                            if (item is CDOAttribute)
                            {
                                CDOAttr = item as CDOAttribute;
                                break;
                            }
                        }

                        if (CDOAttr == null || !CDOAttr.DBColumn) continue;

                        if (paramDBNullColumnName != null)
                        {
                            foreach (string mstrColCaption in paramDBNullColumnName)
                            {
                                if (mstrColCaption.ToUpper() != attribute.Name.ToUpper())
                                {
                                    continue;
                                }
                                else
                                {
                                    ParameterValue = System.DBNull.Value;
                                    break;
                                }
                            }
                        }

                        if (ParameterValue == null) continue;

                        if (CDOAttr.PrimaryKey)
                        {
                            PKColumn+= " AND " + CDOAttr.ColumnName + " = " + Mark + CDOAttr.ColumnName + ParamIndex.ToString();
                            PKParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + ParamIndex.ToString(), ParameterValue));
                        }
                        else
                        {
                            Column = Column + ", " + CDOAttr.ColumnName + " = " + Mark + CDOAttr.ColumnName + ParamIndex.ToString();

                            //是否需要做加密的動作
                            if (CDOAttr.CryptoMode != ColumnCOFlags.NonCryption && ParameterValue.GetType() == typeof(string) && !CDOAttr.PrimaryKey)
                                ParameterValue = DataEncryption(CDOAttr, ParameterValue);

                            ParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + ParamIndex.ToString(), ParameterValue));
                        }
                    }

                    // An item with no SET column adds no statement. An item with SET columns but
                    // no key value throws, which ends the whole call.
                    if (Column.Length > 0)
                    {
                        try
                        {
                            if (PKColumn.Length == 0) throw new Exception("PK欄位：必須要有設定資料!!");
                            CommandText.Append("UPDATE " + TableName + " SET " + Column.Substring(1) + " WHERE 1 = 1 " + PKColumn + ";\n");
                        }
                        catch (Exception e)
                        { throw e; }
                    }

                    // Both lists count toward the 2000 limit here, and only ORACLE is wrapped in
                    // BEGIN ... END in this method.
                    if (ParamList.Count + PKParamList.Count > 2000)
                    {
                        ParamList.AddRange(PKParamList);
                        ReturnValue = ReturnValue + ExecuteNonQuery(((SQL_TYPE == "ORACLE") ? "BEGIN \n" : "") + CommandText.ToString() + ((SQL_TYPE == "ORACLE") ? " \n END;" : ""), ParamList, 3, paramIsSaveLog);
                        CommandText.Length = 0;
                        ParamList.Clear();
                        PKParamList.Clear();
                        ParamIndex = 0;
                    }

                    ParamIndex++;
                    Column = ""; PKColumn = "";
                }

                // Key parameters of the final batch join just before it is sent.
                ParamList.AddRange(PKParamList);
                if (CommandText.Length > 0)
                    ReturnValue = ReturnValue + ExecuteNonQuery(((SQL_TYPE == "ORACLE") ? "BEGIN \n" : "") + CommandText.ToString() + ((SQL_TYPE == "ORACLE") ? " \n END;" : ""), ParamList, 3, paramIsSaveLog);

                if (isStartTransaction) Commit();

                return ReturnValue;
            }
            catch (Exception ex)
            {
                // A transaction opened here is rolled back, together with any batches already sent
                // in it, before rewrapping.
                if (isStartTransaction) Rollback();
                ThrowTransactionError(ex, CommandText.ToString(), ParamList);

                return 0;
            }
        }

        /// <summary>
        /// 刪除作業
        /// </summary>
        /// <param name="paramCDO">傳入的CDO物件</param>
        /// <param name="paramConditionColumnName">傳入刪除的條件，例如：SEQ_NO</param>
        /// <returns>影響到Row的數量</returns>
        public int SubmitDelete<T>(T paramCDO, List<string> paramConditionColumnName = null, bool paramIsSaveLog = true)
        {
            // Without paramConditionColumnName, every key property holding a value becomes a
            // condition. With it, each property whose name matches an entry case-insensitively
            // becomes a condition that uses the entry's own text as column and parameter name, not
            // the attribute's ColumnName. Properties holding null are skipped either way, and
            // values are sent unencrypted. With Mark "@", entry "seq_no" and SEQ_NO 12, the SQL is
            // "DELETE FROM T WHERE 1 = 1  AND seq_no = @seq_no".
            List<IDbDataParameter> mParamList = new List<IDbDataParameter>();
            Type mCDOType = paramCDO.GetType();
            CDOAttribute mCDOAttr = null;
            Object mParameterValue = null;
            StringBuilder mSQL = new StringBuilder();
            string mPKColumn = "";
            string mTableName = "";

            try
            {
                //取Table名稱
                foreach (var item in mCDOType.GetCustomAttributes(false))
                {
                    if (item is CDOAttribute)
                    {
                        mCDOAttr = item as CDOAttribute;
                        mTableName = (mCDOAttr.TableName);
                        break;
                    }
                }

                //切開成個別每一個欄位
                PropertyInfo[] mAttributes = mCDOType.GetProperties();

                foreach (var attribute in mAttributes)
                {
                    mParameterValue = attribute.GetValue(paramCDO, null);
                    if (mParameterValue == null) { continue;}

                    mCDOAttr = null;
                    foreach (var item in attribute.GetCustomAttributes(false))
                    {
                        if (item is CDOAttribute)
                        {
                            mCDOAttr = item as CDOAttribute;
                            break;
                        }
                    }

                    if (mCDOAttr == null || !mCDOAttr.DBColumn) continue;

                    if (paramConditionColumnName != null)
                    {
                        foreach (string mstrColCaption in paramConditionColumnName)
                        {
                            if (mstrColCaption.ToUpper() != attribute.Name.ToUpper())
                            {
                                continue;
                            }
                            else
                            {
                                mPKColumn += " AND " + mstrColCaption + " = " + Mark + mstrColCaption;
                                mParamList.Add(Base_GetDbParamInstance(Mark + mstrColCaption, mParameterValue));
                            }
                        }
                    }
                    else
                    {
                        if (!mCDOAttr.PrimaryKey) continue;

                        mPKColumn += " AND " + mCDOAttr.ColumnName + " = " + Mark + mCDOAttr.ColumnName;
                        mParamList.Add(Base_GetDbParamInstance(Mark + mCDOAttr.ColumnName, mParameterValue));
                    }
                }

                mSQL.Length = 0;
                // As with UPDATE, if no condition is collected, the statement is refused.
                if (mPKColumn.Length == 0) throw new Exception("PK欄位：必須要有設定資料!!");
                mSQL.Append("DELETE FROM " + mTableName + " WHERE 1 = 1 " + mPKColumn + "\n");

                return ExecuteNonQuery(mSQL.ToString(), mParamList, 3, paramIsSaveLog);
            }
            catch (Exception ex)
            {
                ThrowTransactionError(ex, mSQL.ToString(), mParamList);
                return 0;
            }
        }

        public int SubmitMultiDelete<T>(List<T> paramCDOList, List<string> paramConditionColumnName = null, bool paramIsSaveLog = true)
        {
            // Builds one DELETE per item with index-suffixed names, batched and wrapped as in
            // SubmitMultiUpdate. Here the attribute is checked before the value is read. With no
            // condition list, a key property holding null throws with the column's name and aborts
            // the call; with a list, matching properties are added whatever their value.
            List<IDbDataParameter> ParamList = new List<IDbDataParameter>();
            List<IDbDataParameter> PKParamList = new List<IDbDataParameter>();
            Type CDOType = null;
            CDOAttribute CDOAttr = null;
            Object ParameterValue = null;
            StringBuilder CommandText = new StringBuilder();

            int ParamIndex = 1;
            int ReturnValue = 0;
            bool isStartTransaction = (!IsTransaction);
            string PrimaryKey = "";
            string TableName = "";

            try
            {
                if (isStartTransaction) BeginTransaction();

                // As in SubmitMultiInsert, the lambda shares the outer locals, so text and
                // parameters accumulate across items.
                paramCDOList.ForEach(x =>
                {
                    CDOType = x.GetType();
                    CDOAttr = null;

                    foreach (var item in CDOType.GetCustomAttributes(false))
                    {
                        if (item is CDOAttribute)
                        {
                            CDOAttr = item as CDOAttribute;
                            TableName = CDOAttr.TableName;
                            break;
                        }
                    }

                    foreach ( var attribute in CDOType.GetProperties())
                    {
                        CDOAttr = null;
                        foreach (var item in attribute.GetCustomAttributes(false))
                        {
                            if (item is CDOAttribute)
                            {
                                CDOAttr = item as CDOAttribute;
                                break;
                            }
                        }

                        if (CDOAttr == null || !CDOAttr.DBColumn) continue;

                        ParameterValue = attribute.GetValue(x, null);

                        if (paramConditionColumnName != null)
                        {
                            foreach (string mstrColCaption in paramConditionColumnName)
                            {
                                if (mstrColCaption.ToUpper() != attribute.Name.ToUpper())
                                {
                                    continue;
                                }
                                else
                                {
                                    PrimaryKey += " AND " + mstrColCaption + " = " + Mark + mstrColCaption + ParamIndex.ToString();
                                    ParamList.Add(Base_GetDbParamInstance(Mark + mstrColCaption + ParamIndex.ToString(), ParameterValue));
                                }
                            }
                        }
                        else
                        {
                            if (!CDOAttr.PrimaryKey) continue;
                            if (ParameterValue == null) throw new Exception("PK欄位「" + CDOAttr.ColumnName + "」：必須要有設定資料!!");

                            PrimaryKey += " AND " + CDOAttr.ColumnName + " = " + Mark + CDOAttr.ColumnName + ParamIndex.ToString();
                            ParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + ParamIndex.ToString(), ParameterValue));
                        }
                    }

                    CommandText.Append("DELETE FROM " + TableName + " WHERE 1 = 1 " + PrimaryKey + ";\n");
                    // The limit counts the condition parameters, which are the only ones this
                    // method sends.
                    if (ParamList.Count > 2000)
                    {
                        ReturnValue = ReturnValue + ExecuteNonQuery(((SQL_TYPE == "ORACLE") ? "BEGIN \n" : "") + CommandText.ToString() + ((SQL_TYPE == "ORACLE") ? " \n END;" : ""), ParamList, 3, paramIsSaveLog);
                        CommandText.Length = 0;
                        ParamList.Clear();
                        ParamIndex = 0;
                    }

                    ParamIndex++;
                    PrimaryKey = "";
                });

                // Sends the last partial batch, if any; an empty list sends nothing and returns 0
                // after committing.
                if (CommandText.Length != 0) ReturnValue = ReturnValue + ExecuteNonQuery(((SQL_TYPE == "ORACLE") ? "BEGIN \n" : "") + CommandText.ToString() + ((SQL_TYPE == "ORACLE") ? " \n END;" : ""), ParamList, 3, paramIsSaveLog);

                if (isStartTransaction) Commit();

                return ReturnValue;
            }
            catch (Exception ex)
            {
                // A transaction opened here is rolled back, with every batch already sent in it,
                // before the error is rewrapped.
                if (isStartTransaction) Rollback();
                ThrowTransactionError(ex, CommandText.ToString(), ParamList);

                return 0;
            }
        }

        #endregion
    }
}
