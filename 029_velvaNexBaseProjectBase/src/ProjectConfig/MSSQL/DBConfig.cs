/*
 * Loads configuration rows (name, numeric value and text) from Tb_SystemConfig into a DataTable
 * and answers lookups from that in-memory copy. Each GetInstance call builds a new object whose
 * constructor runs the query, so every instance holds its own snapshot until GetConfigurationData
 * is called again. Reloads and lookups on one instance set CheckUseConfigFlag while they work, and
 * they wait, polling every 100 ms, while another has it set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.Utility;
using System.Data;
using System.Linq.Expressions;
using System.Threading;

namespace velvaNex.Base.ProjectBase.ProjectConfig.MSSQL
{
    /// <summary>
    /// 應用程式設定檔設置類別.
    /// </summary>
    public class DBConfig : IDBConfig
    {
        #region Const
        private const string CONST_NAME = "ConfigName";
        private const string CONST_VALUE = "ConfigValue";
        private const string CONST_CONTENT = "ConfigString";
        private const string TABLE_NAME = "Tb_SystemConfig";
        #endregion

        #region Field
        private DataTable DBConfigData = null;
        bool CheckUseConfigFlag = false;
        private System.Text.StringBuilder CommandText = new System.Text.StringBuilder();
        private DBBase DataObject = new DBBase();
        /// <summary>
        /// Holds the ConfigName values exactly as read. Contains uses this list and is
        /// case-sensitive, while GetValue and GetContent compare names ignoring case.
        /// </summary>
        List<string> KeyList = null;
        private static object UtilityLock = typeof(DBConfig);
        #endregion

        #region Constructor
        /// <summary> 禁止進行實體化
        /// </summary>
        private DBConfig() 
        { 
            //讀取配置文件數據
            GetConfigurationData();
        } 
        #endregion

        #region Public Function
        /// <summary>
        ///  获取实例
        /// </summary>
        /// <returns></returns>
        public static IDBConfig GetInstance()
        {
            // This creates a fresh instance on every call, and each one queries the database in
            // its constructor.
            return new DBConfig();
        }
        /// <summary> 重新讀取Config資料
        /// </summary>
        public void GetConfigurationData()
        {
            while (CheckUseConfigFlag)
            {
                Thread.Sleep(100);
            }
            CheckUseConfigFlag = true;
            try
            {
                //先釋放DataTable的記憶體空間
                PublicUtility.GetInstance().ResetDataTable(ref DBConfigData);

                //讀取Config資料
                CommandText.Length = 0;
                CommandText.AppendLine("SELECT " + CONST_NAME + ", " + CONST_VALUE + ", " + CONST_CONTENT);
                CommandText.AppendLine("FROM Tb_SystemConfig;");

                // Replaces the table and rebuilds KeyList from its ConfigName column.
                DBConfigData = DataObject.GetDataTableBySql(CommandText.ToString());
                KeyList = DBConfigData.AsEnumerable().Select(x => x[CONST_NAME].ToString()).ToList();
            }
            catch
            {
                throw;
            }
            finally
            {
                // Runs on success and on failure, so a failed load still leaves the flag cleared
                // and the builder empty.
                CommandText.Length = 0;
                CheckUseConfigFlag = false;
            }
        }
        /// <summary> 取得Config資料
        /// </summary>
        /// <param name="paramKey"></param>
        /// <returns></returns>
        public decimal GetValue(string paramKey)
        {
            lock (paramKey)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100);
                }
                CheckUseConfigFlag = true;
                decimal rDecValue = 0;
                bool rBolFind = false;
                try
                {
                    if (DBConfigData == null)
                    {
                        // The flag is cleared before the nested load because GetConfigurationData
                        // would otherwise wait forever on the flag this method just set. It is set
                        // again afterwards.
                        CheckUseConfigFlag = false;
                        GetConfigurationData();
                        CheckUseConfigFlag = true;
                    }
                    for (int i = 0; i <= DBConfigData.Rows.Count - 1; i++)
                    {
                        // Names are compared after ToUpper, and the first matching row wins.
                        if (DBConfigData.Rows[i]["ConfigName"].ToString().ToUpper() == paramKey.ToUpper())
                        {
                            // A ConfigValue that does not parse as decimal throws, and the
                            // exception propagates to the caller.
                            rDecValue = decimal.Parse(DBConfigData.Rows[i]["ConfigValue"].ToString());
                            rBolFind = true;
                            break;
                        }
                    }
                }
                catch
                {
                    throw;
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }
                // A missing key returns 0, which looks the same as a stored 0.
                if (rBolFind)
                    return rDecValue;
                else
                    return 0;
            }
        }
        public string GetContent(string paramKey)
        {
            lock (paramKey)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100);
                }
                CheckUseConfigFlag = true;
                string rValue = "";
                bool rBolFind = false;
                try
                {
                    if (DBConfigData == null)
                    {
                        CheckUseConfigFlag = false;
                        GetConfigurationData();
                        CheckUseConfigFlag = true;
                    }
                    for (int i = 0; i <= DBConfigData.Rows.Count - 1; i++)
                    {
                        if (DBConfigData.Rows[i][CONST_NAME].ToString().ToUpper() == paramKey.ToUpper())
                        {
                            // The text is trimmed. A missing key returns an empty string.
                            rValue = DBConfigData.Rows[i][CONST_CONTENT].ToString().Trim();
                            rBolFind = true;
                            break;
                        }
                    }
                }
                catch
                {
                    throw;
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }
                if (rBolFind)
                    return rValue;
                else
                    return "";
            }
        }
        /// <summary> 檢查是否包含此KEY值
        /// </summary>
        /// <param name="paramKey"></param>
        /// <returns></returns>
        public bool Contains(string paramKey)
        {
            lock (paramKey)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100);
                }
                try
                {
                    CheckUseConfigFlag = true;
                    // The check uses the KeyList from the last load and is case-sensitive.
                    return KeyList.Contains(paramKey);
                }
                catch
                {
                    throw;
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }
            }
        }
        #endregion
    }
}
