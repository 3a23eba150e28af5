/*
 * Reads system settings from the PostgreSQL table tb_system_config through a data-access layer.
 * CDOtb_system_config maps each column by attribute, DAOtb_system_config queries the rows for
 * project COMMON and for PublicUtility.ProjectName, and DBConfig keeps the resulting list in one
 * lazily created instance. GetValue and GetContent return config_value or config_string of the
 * first name that matches regardless of case, and Contains checks the loaded names exactly. Every
 * DBConfig member runs under the static UtilityLock and also waits on CheckUseConfigFlag. Because
 * project rows come first, a project setting wins over a COMMON setting with the same name.
 */
using System;
using System.Data;
using System.Text;
using System.Collections.Generic;
using System.Linq;
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.Utility;
using Core.DataObject;

namespace velvaNex.Base.ProjectBase.ProjectConfig.PGSQL
{
    /// <summary>
    /// 系統參數組態
    /// </summary>
    [CDO(TableName = "tb_system_config")]
    public class CDOtb_system_config : CDOBase
    {
        /// <summary>
        /// The attributes give the column name and SQL type used by the data layer; project_name
        /// and config_name together are marked as the primary key.
        /// </summary>
        [CDO(ColumnName = "sid", DBType = SqlDbType.Int)]
        public int? sid { get; set; }
        [CDO(ColumnName = "project_name", DBType = SqlDbType.NVarChar, PrimaryKey = true)]
        public string project_name { get; set; }
        [CDO(ColumnName = "config_name", DBType = SqlDbType.NVarChar, PrimaryKey = true)]
        public string config_name { get; set; }
        [CDO(ColumnName = "config_desc", DBType = SqlDbType.NVarChar)]
        public string config_desc { get; set; }
        /// <summary>
        /// Nullable, so a row with no number maps to null and GetValue then falls back to 0.
        /// </summary>
        [CDO(ColumnName = "config_value", DBType = SqlDbType.Money)]
        public decimal? config_value { get; set; }
        /// <summary>
        /// Text form of the setting, read by GetContent.
        /// </summary>
        [CDO(ColumnName = "config_string", DBType = SqlDbType.NVarChar)]
        public string config_string { get; set; }
        [CDO(ColumnName = "unit", DBType = SqlDbType.NVarChar)]
        public string unit { get; set; }
        [CDO(ColumnName = "version", DBType = SqlDbType.Int)]
        public int? version { get; set; }
        [CDO(ColumnName = "insert_datetime", DBType = SqlDbType.DateTime)]
        public DateTime? insert_datetime { get; set; }
        [CDO(ColumnName = "insert_man", DBType = SqlDbType.NVarChar)]
        public string insert_man { get; set; }
        [CDO(ColumnName = "update_datetime", DBType = SqlDbType.DateTime)]
        public DateTime? update_datetime { get; set; }
        [CDO(ColumnName = "update_man", DBType = SqlDbType.NVarChar)]
        public string update_man { get; set; }
    }

    /// <summary>
    /// 系統參數組態 DAO object
    /// </summary>
    public class DAOtb_system_config : DAOBase<CDOtb_system_config>
    {
        public DAOtb_system_config()
            : base(DefaultOrderColumn.Key, null)
        {
        }

        /// <summary>
        /// 依照當前專案取得相關的組態設定
        /// </summary>
        public object QueryByCurrentProject(QueryRelatedInfo paramInfo)
        {
            StringBuilder CommandText = new StringBuilder();
            List<IDbDataParameter> Params = new List<IDbDataParameter>();

            //取得全系統的config 加上目前這專案的config
            CommandText.AppendLine("SELECT * FROM tb_system_config ");
            // The project name is written into the SQL text as an N'...' literal, so Params stays
            // empty; e.g. ProjectName "ERP" gives WHERE project_name = 'COMMON' OR project_name =
            // N'ERP'.
            CommandText.AppendLine("WHERE project_name = 'COMMON' OR project_name = N'" + PublicUtility.ProjectName + "' ");

            // Defaults the ordering, so the project's rows come before COMMON rows.
            if (paramInfo.OrderBy == null || paramInfo.OrderBy.Trim() == "") paramInfo.OrderBy = "project_name = 'COMMON', config_name";

            // DBConfig passes ReturnMode.List and casts the returned object to
            // List<CDOtb_system_config>, so the two must stay in step.
            return base.Base_GetMultiTypeData<CDOtb_system_config>(CommandText, Params, paramInfo);
        }
    }

    public class DBConfig : IDBConfig
    {
        /// <summary>
        /// Created on the first GetInstance call and kept for the process.
        /// </summary>
        private static DBConfig DBConfigUtility = null;
        private static object UtilityLock = typeof(DBConfig);
        /// <summary>
        /// Rows from the last load; set to null at the start of each reload.
        /// </summary>
        private List<CDOtb_system_config> ConfigData = null;
        private bool CheckUseConfigFlag = false;
        private List<string> KeyList = null;

        private DBConfig()
        {
            // The first GetInstance call runs the query; if it throws, no instance is stored and
            // the next call tries again.
            GetConfigurationData();
        }

        /// <summary>
        /// 取得 Singleton 化初始值
        /// </summary>
        /// <returns></returns>
        public static DBConfig GetInstance()
        {
            lock (UtilityLock)
            {
                if (DBConfigUtility == null) DBConfigUtility = new DBConfig();
                return DBConfigUtility;
            }
        }

        /// <summary>
        /// 取得DB中的組態內容
        /// </summary>
        public void GetConfigurationData()
        {
            // Monitor locks are reentrant for the same thread, so GetValue and GetContent can call
            // this while they already hold UtilityLock.
            lock (UtilityLock)
            {
                // The flag is only set by code holding UtilityLock, and GetValue and GetContent
                // clear it before calling in, so this loop finds it clear.
                while (CheckUseConfigFlag)
                {
                    System.Threading.Thread.Sleep(100);
                }

                CheckUseConfigFlag = true;

                DAOtb_system_config dao = new DAOtb_system_config();

                try
                {
                    // Cleared first so that, if the query throws, ConfigData is null and the next
                    // GetValue or GetContent reloads.
                    ConfigData = null;
                    ConfigData = (List<CDOtb_system_config>)dao.QueryByCurrentProject(new QueryRelatedInfo() { PageNum = 0, ReturnType = ReturnMode.List });

                    // Names keep their stored case; a name present in both COMMON and the project
                    // appears twice.
                    KeyList = ConfigData.AsEnumerable().Select(x => x.config_name.ToString()).ToList();
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }
            }
        }

        /// <summary>
        /// 取得這個key的值
        /// </summary>
        /// <param name="paramKey">key值</param>
        /// <returns>回傳的值</returns>
        public decimal GetValue(string paramKey)
        {
            // One shared lock serialises all readers and reloads.
            lock (UtilityLock)
            {
                while (CheckUseConfigFlag)
                {
                    System.Threading.Thread.Sleep(100);
                }

                CheckUseConfigFlag = true;

                decimal? ReturnValue = 0;

                bool value_is_exists = false;

                try
                {
                    if (ConfigData == null)
                    {
                        CheckUseConfigFlag = false;
                        GetConfigurationData();
                        CheckUseConfigFlag = true;
                    }

                    // First match in query order; e.g. with rows (ERP, Timeout, 60) and (COMMON,
                    // Timeout, 30), GetValue("timeout") returns 60.
                    ReturnValue = ConfigData.Where(x => x.config_name.ToUpper() == paramKey.ToUpper()).Select(x => x.config_value).FirstOrDefault();
                    // A matching row with a null config_value counts as missing, the same as no
                    // match.
                    value_is_exists = ReturnValue != null;
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }

                // Missing or null values give 0, which cannot be told apart from a stored 0.
                return value_is_exists ? ReturnValue.Value : decimal.Zero;
            }
        }

        /// <summary>
        /// 取得這個key的值
        /// </summary>
        /// <param name="paramKey">key值</param>
        /// <returns>回傳的值</returns>
        public string GetContent(string paramKey)
        {
            lock (UtilityLock)
            {
                while (CheckUseConfigFlag)
                {
                    System.Threading.Thread.Sleep(100);
                }

                CheckUseConfigFlag = true;

                string ReturnValue = "";

                bool value_is_exists = false;

                try
                {
                    if (ConfigData == null)
                    {
                        CheckUseConfigFlag = false;
                        GetConfigurationData();
                        CheckUseConfigFlag = true;
                    }

                    ReturnValue = ConfigData.Where(x => x.config_name.ToUpper() == paramKey.ToUpper()).Select(x => x.config_string).FirstOrDefault();
                    // A value of only spaces counts as missing and gives ""; any other value is
                    // returned untrimmed, so " a " stays " a ".
                    value_is_exists = ReturnValue != null && ReturnValue.Trim() != "";
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }

                return value_is_exists ? ReturnValue : "";
            }
        }

        public bool Contains(string paramKey)
        {
            lock (UtilityLock)
            {
                while (CheckUseConfigFlag)
                {
                    System.Threading.Thread.Sleep(100);
                }

                try
                {
                    CheckUseConfigFlag = true;
                    // Exact-case match against the names from the last load; this never triggers a
                    // load.
                    return KeyList.Contains(paramKey);
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }
            }
        }
    }
}
