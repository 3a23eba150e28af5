/*
 * Loads every row of TB_SYSTEM_CONFIG from Oracle into a DataTable and answers lookups by config
 * name: GetValue parses CONFIG_VALUE as a decimal, GetContent returns the trimmed CONFIG_STRING,
 * and Contains checks a cached list of names. GetInstance returns a new object on every call, and
 * the constructor runs the query at once, so each instance holds its own snapshot until
 * GetConfigurationData is called again. Calls on one instance take turns through
 * CheckUseConfigFlag, polled every 100 ms. GetValue and GetContent match names regardless of case,
 * while Contains needs the exact case.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Threading;
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.Utility;
using velvaNex.Base.ProjectBase.ProjectException;
using System.Collections.Generic;

namespace velvaNex.Base.ProjectBase.ProjectConfig.Oracle
{
    public class DBConfig : IDBConfig
    {
        private const string CONST_NAME = "CONFIG_NAME";
        private const string CONST_VALUE = "CONFIG_VALUE";
        private const string CONST_CONTENT = "CONFIG_STRING";
        private const string TABLE_NAME = "TB_SYSTEM_CONFIG";
        private static object UtilityLock = typeof(DBConfig);
        /// <summary>
        /// Snapshot of the table with the columns CONFIG_NAME, CONFIG_VALUE and CONFIG_STRING.
        /// </summary>
        private DataTable DBConfigData = null;
        private bool CheckUseConfigFlag = false;
        /// <summary>
        /// Reused query buffer, emptied before the query is built and again in finally.
        /// </summary>
        private StringBuilder CommandText = new StringBuilder();
        private DBBase DataObject = new DBBase();
        /// <summary>
        /// CONFIG_NAME of each row, in the order returned by the query, used for exact-match
        /// Contains.
        /// </summary>
        private List<String> KeyList = null;
        /// <summary>
        /// 組態設定
        /// </summary>
        private DBConfig()
        {
            GetConfigurationData();
        }

        /// <summary>
        /// 取得新的組態物件
        /// </summary>
        /// <returns></returns>
        public static IDBConfig GetInstance()
        {
            // No caching: each call queries the database through the constructor.
            return new DBConfig();
        }

        /// <summary>
        /// 取得DB中的組態內容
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
                // The old table is passed by reference to ResetDataTable; the variable is then
                // replaced by the table that GetDataTableBySql returns.
                PublicUtility.GetInstance().ResetDataTable(ref DBConfigData);
                CommandText.Length = 0;

                CommandText.Append("SELECT CONFIG_NAME, CONFIG_VALUE, CONFIG_STRING ");
                CommandText.Append("FROM " + TABLE_NAME);

                DBConfigData = DataObject.GetDataTableBySql(CommandText.ToString());
                // Names are kept as stored, so Contains must be given the exact case used in the
                // table.
                KeyList = DBConfigData.AsEnumerable().Select(x => x[CONST_NAME].ToString()).ToList();
            }
            finally
            {
                CommandText.Length = 0;
                // Cleared in finally so that a failed query does not leave later calls waiting.
                CheckUseConfigFlag = false;
            }
        }

        /// <summary>
        /// 取得這個key的值
        /// </summary>
        /// <param name="paramKey">key值</param>
        /// <returns>回傳的值</returns>
        public decimal GetValue(string paramKey)
        {
            lock (paramKey)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100);
                }

                CheckUseConfigFlag = true;

                decimal ReturnValue = 0;
                bool value_is_exists = false;

                try
                {
                    // A null table triggers a load; the flag is dropped first because
                    // GetConfigurationData waits until it is clear, and it is set again
                    // afterwards.
                    if (DBConfigData == null)
                    {
                        CheckUseConfigFlag = false;
                        GetConfigurationData();
                        CheckUseConfigFlag = true;
                    }

                    // Linear scan in which the first case-insensitive match wins; e.g. the key
                    // "maxRows" matches a row named "MAXROWS".
                    for (int i = 0; i <= DBConfigData.Rows.Count - 1; i++)
                    {
                        if (DBConfigData.Rows[i][CONST_NAME].ToString().ToUpper() == paramKey.ToUpper())
                        {
                            // A DBNull CONFIG_VALUE becomes an empty string, and decimal.Parse
                            // then throws; finally still clears the flag.
                            ReturnValue = decimal.Parse(DBConfigData.Rows[i][CONST_VALUE].ToString());
                            value_is_exists = true;
                            break;
                        }
                    }
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }

                // A missing key and a stored 0 both return 0, so the result alone cannot tell them
                // apart.
                if (!value_is_exists) return 0;
                return ReturnValue;
            }
        }

        /// <summary>
        /// 取得這個key的值
        /// </summary>
        /// <param name="paramKey">key值</param>
        /// <returns>回傳的值</returns>
        public string GetContent(string paramKey)
        {
            lock (paramKey)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100);
                }

                CheckUseConfigFlag = true;

                string ReturnValue = "";
                bool value_is_exists = false;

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
                            // Surrounding spaces are removed; a DBNull CONFIG_STRING gives "".
                            ReturnValue = DBConfigData.Rows[i][CONST_CONTENT].ToString().Trim();
                            value_is_exists = true;
                            break;
                        }
                    }
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }

                // A missing key and an empty stored string both return "".
                if (!value_is_exists) return "";
                return ReturnValue;
            }
        }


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
                    // Exact, case-sensitive match against the names from the last load; this never
                    // triggers a load.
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
