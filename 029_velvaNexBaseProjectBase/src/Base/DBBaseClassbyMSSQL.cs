/*
 * Wraps one DBBase, built from the DBBaseName configuration, behind SQL Server-style helpers for
 * running commands, filling DataTables, creating parameters and controlling transactions.
 * Base_Transaction runs a command and then writes a row to TbSystemMaintainLog with @-prefixed
 * parameters. If the command fails, it writes an 'E' row holding the exception text and then
 * rethrows. Every helper is called on the DBBase object itself, not on the Base_GetDataObject
 * member held inside it.
 */
using velvaNex.Base.ProjectBase.ProjectConfig.PGSQL;
using velvaNex.Base.ProjectBase.Utility;
using Core.DataObject;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// 資料庫操作基礎類別（SQLServer）
    ///     封裝所有資料庫操作，藉由GetSqlConnection傳入System.Data.SqlCommand物件
    ///     相關動作皆在此類別執行，實現高內聚。
    /// </summary>
    public class DBBaseClassbyMSSQL
    {
        /// <summary>
        /// Database Object
        /// </summary>
        DBBase DataObject = null;

        /// <summary>
        /// 建構式
        /// </summary>
        public DBBaseClassbyMSSQL()
        {
            // The parameterless DBBase constructor reads the DBBaseName app setting.
            DataObject = new DBBase();
        }

        /// <summary>
        /// 取得資料庫連線物件
        /// </summary>
        /// <returns>SqlConnection物件實體</returns>
        public IDbConnection GetSqlConnection()
        {
            return DataObject.Connection;
        }
        /// <summary>
        /// 取得Object物件
        /// </summary>
        /// <returns></returns>
        public SimpleDataObject Base_GetDataObject()
        {
            // Returns the wrapped DBBase typed as SimpleDataObject. Despite the shared name, this
            // is not DBBase's Base_GetDataObject property.
            return DataObject;
        }
        /// <summary>
        /// 執行開啟Transaction
        /// </summary>
        /// <param name="paramCommandText"></param>
        /// <returns></returns>
        public int Base_Transaction(string paramCommandText)
        {
            return Base_Transaction(paramCommandText, null);
        }

        /// <summary>
        /// 執行開啟Transaction
        /// </summary>
        /// <param name="paramCommandText"></param>
        /// <param name="parameterCollection"></param>
        /// <returns></returns>
        public int Base_Transaction(string paramCommandText, List<IDbDataParameter> parameterCollection)
        {
            int ReturnIntParam = -1;

            try
            {
                // Runs through the DBBase's inherited two-argument ExecuteNonQuery, not DBBase's
                // own lock-and-transaction overloads, and then logs the command.
                ReturnIntParam = DataObject.ExecuteNonQuery(paramCommandText, parameterCollection);
                this.SaveMaintainLog(paramCommandText, parameterCollection);
            }
            catch (Exception ex)
            {
                // A failed command is logged with its exception, then the same exception object is
                // thrown again.
                this.SaveMaintainLog(paramCommandText, parameterCollection, ex);
                throw ex;
            }

            return ReturnIntParam;
        }

        /// <summary>
        /// 寫入Maintain Log
        /// </summary>
        /// <param name="paramCommandText"></param>
        /// <param name="parameterCollection"></param>
        private void SaveMaintainLog(string paramCommandText, List<IDbDataParameter> parameterCollection)
        {
            this.SaveMaintainLog(paramCommandText, parameterCollection, null);
        }

        /// <summary>
        /// 寫入Maintain Log
        /// </summary>
        /// <param name="paramCommandText"></param>
        /// <param name="parameterCollection"></param>
        /// <param name="paramException"></param>
        private void SaveMaintainLog(string paramCommandText, List<IDbDataParameter> parameterCollection, Exception paramException)
        {
            List<IDbDataParameter> __ParamList = new List<IDbDataParameter>();
            StringBuilder __CommandText = new StringBuilder();

            // MaintainMode is 'E' when an exception is passed, otherwise the command's first
            // character. An empty command text makes Substring throw.
            __CommandText.AppendLine("INSERT INTO TbSystemMaintainLog (ProjectName, MaintainMode, MaintainContext, MaintainSid) VALUES ( ");
            __CommandText.AppendLine("@ProjectName, ");
            if (paramException != null)
            {
                __CommandText.AppendLine(paramException != null ? "'E', " : "'" + paramCommandText.Substring(0,1)+ "', ");
            }
            else
            {
                __CommandText.AppendLine("'" + paramCommandText.Substring(0, 1) + "', ");
            }
            __CommandText.AppendLine("@MaintainContext, ");
            __CommandText.AppendLine("@MaintainSid);");
            
            if (parameterCollection != null && parameterCollection.Count > 0)
            {
               //目前參數
               foreach (IDbDataParameter Param in parameterCollection)
               {
                    // Parameter values are appended to the logged text as @SourceColumn = [value];
                    // lines.
                    paramCommandText += "\n @" + Param.SourceColumn + " = [" + Param.Value + "];";
               }
               
            }

            __ParamList.Add(this.Base_GetDbParamInstance("@ProjectName", PublicUtility.ProjectName ?? ""));

            // When an exception is present, its message and stack trace come before the command
            // text.
            if (paramException != null)
                __ParamList.Add(this.Base_GetDbParamInstance("@MaintainContext", "Exception : " + paramException.Message + "\n Exception.StackTrace : " + paramException.StackTrace + "\n\n" + paramCommandText));
            else
                __ParamList.Add(this.Base_GetDbParamInstance("@MaintainContext", paramCommandText));

            // MaintainSid holds the PublicUtility login user, or empty when none is set.
            __ParamList.Add(this.Base_GetDbParamInstance("@MaintainSid", PublicUtility.LoginUser ?? ""));

            // The log insert runs through the same DBBase and overload as the command it records.
            DataObject.ExecuteNonQuery(__CommandText.ToString(), __ParamList);
        }

        /// <summary>
        /// 填值，將傳入的Sql Command命令轉換成DataTable集合
        /// </summary>
        /// <param name="paramCommandText">Sql Command命令</param>
        /// <returns>DataTable集合</returns>
        public DataTable Base_Fill(string paramCommandText)
        {
            return DataObject.GetDataTableBySql(paramCommandText);
        }

        /// <summary>
        /// 填值，將傳入的Sql Command命令轉換成DataTable集合
        /// </summary>
        /// <param name="paramCommandText"></param>
        /// <param name="parameterCollection"></param>
        /// <returns></returns>
        public DataTable Base_Fill(string paramCommandText, List<IDbDataParameter> parameterCollection)
        {
            return DataObject.GetDataTableBySql(paramCommandText, parameterCollection);
        }

        /// <summary>
        /// 依條件查詢資料後增加至表格最後
        /// </summary>
        /// <param name="paramData">要增加據的Table物件</param>
        /// <param name="paramSqlCommand">條件式</param>
        /// <param name="param"></param>
        public void AppendFillData(ref DataTable paramData, string paramSqlCommand, List<IDbDataParameter> parameters)
        {
            // Delegates to the DBBase's AppendFillData, passing the table by ref.
            DataObject.AppendFillData(ref paramData, paramSqlCommand, parameters);
        }
        
        /// <summary>
        /// 取得Command Parameter實體
        /// </summary>
        /// <returns>Command Parameter實體</returns>
        public IDbDataParameter Base_GetDbParamInstance()
        {
            // Each call creates a new command on the DBBase connection only to get a parameter of
            // the matching provider type.
            return DataObject.Connection.CreateCommand().CreateParameter();
        }

        public int? GetLastSidByTable(string paramTableName)
        {
            DataTable __DT = null;
            // TOP 1 with ORDER BY Sid DESC fetches the largest Sid. The table name goes straight
            // into the SQL text.
            __DT = Base_Fill("SELECT TOP 1 Sid FROM " + paramTableName + " ORDER BY Sid DESC;");

            // DataRow lookup by name falls back to a case-insensitive match, so SID finds the Sid
            // column. No rows gives null, and a non-integer value makes int.Parse throw.
            if (__DT != null && __DT.Rows.Count > 0) return int.Parse(__DT.Rows[0]["SID"].ToString());

            return null;
        }

        /// <summary>
        /// 取得Command Parameter實體
        /// </summary>
        /// <param name="ParamName">變數名稱</param>
        /// <param name="ParameValue">內容</param>
        /// <returns>Command Parameter實體</returns>
        public IDbDataParameter Base_GetDbParamInstance(string ParamName, string ParameValue)
        {
            IDbDataParameter __ReturnValue = Base_GetDbParamInstance();
            __ReturnValue.ParameterName = ParamName;
            __ReturnValue.Value = ParameValue;
            return __ReturnValue;
        }

        /// <summary>
        /// 取得Command Parameter實體
        /// </summary>
        /// <param name="ParamName"></param>
        /// <param name="ParameValue"></param>
        /// <param name="paramDbType"></param>
        /// <returns></returns>
        public IDbDataParameter Base_GetDbParamInstance(string ParamName, string ParameValue, DbType paramDbType)
        {
            // Sets DbType after the name and value.
            IDbDataParameter __ReturnValue = Base_GetDbParamInstance(ParamName, ParameValue);
            __ReturnValue.DbType = paramDbType;
            return __ReturnValue;
        }

        /// <summary>
        /// Transaction control acts on the wrapped DBBase itself, not on the Base_GetDataObject
        /// instance that DBBase uses for its own transactional ExecuteNonQuery.
        /// </summary>
        public void Base_BeginTransaction()
        {
            DataObject.BeginTransaction();
        }

        public void Base_Commit()
        {
            DataObject.Commit();
        }

        public void Base_Rollback()
        {
            DataObject.Rollback();
        }
    }
}
