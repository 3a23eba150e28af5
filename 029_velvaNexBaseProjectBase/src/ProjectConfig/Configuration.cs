/*
 * Keeps one process-wide copy of the settings in Lib\ProjectConfig.xml under the application's
 * startup folder, held in a DataSet whose ProjectConfig table stores each setting as a column of
 * its first row. GetInstance builds the single instance under a static lock. AppSettings prefers
 * an in-memory override dictionary over the XML value, and SetConfigValue writes into the row and
 * saves the whole DataSet back to the file. Each DataSet access first polls CheckUseConfigFlag
 * every 100 ms until no other access is running. When PublicUtility.StartProjectFlag is false,
 * every member except RemoveUserDefinitionConfiguration returns at once: reads give an empty
 * string and writes do nothing.
 */
using System;
using System.Data;
using System.Threading;
using System.Collections.Generic;
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.Utility;
using velvaNex.Base.ProjectBase.ProjectException;

namespace velvaNex.Base.ProjectBase.ProjectConfig
{
    public class Configuration : IConfiguration
    {
        /// <summary>
        /// Shared instance, created on the first GetInstance call and kept for the process.
        /// </summary>
        private static Configuration ConfigurationUtility = null;
        private static object UtilityLock = typeof(Configuration);
        /// <summary>
        /// Settings are columns of Tables["ProjectConfig"].Rows[0]; this stays null until a load
        /// runs, for example when the constructor ran while StartProjectFlag was false.
        /// </summary>
        private DataSet ConfigurationData = null;
        /// <summary>
        /// Busy flag, set while one call reads or writes ConfigurationData; other calls sleep in
        /// 100 ms steps until it is cleared.
        /// </summary>
        private bool CheckUseConfigFlag = false;
        /// <summary>
        /// Fixed when the instance is built; e.g. a startup path of C:\App gives
        /// C:\App\Lib\ProjectConfig.xml.
        /// </summary>
        private readonly string XML_CONFIG_PATH = System.Windows.Forms.Application.StartupPath + @"\Lib\ProjectConfig.xml";
        /// <summary>
        /// 暫存的使用自定義參數會放一份copy於此
        /// </summary>
        private Dictionary<string, string> UserDefinitionConfigurationData = new Dictionary<string, string>();

        /// <summary>
        /// 組態設定
        /// </summary>
        private Configuration()
        {
            // When the project is not started, no file is read and ConfigurationData stays null;
            // AppSettings and SetConfigValue load it on demand once the flag is true.
            if (!PublicUtility.StartProjectFlag) return;
            GetConfigurationData();
        }

        /// <summary>
        /// 取得 Singleton 化初始值
        /// </summary>
        /// <returns></returns>
        public static Configuration GetInstance()
        {
            lock (UtilityLock)
            {
                // The check and the creation both run under UtilityLock, so concurrent first calls
                // build one instance.
                if (ConfigurationUtility == null) ConfigurationUtility = new Configuration();
                return ConfigurationUtility;
            }
        }

        /// <summary>
        /// 取得XML檔中的組態內容
        /// </summary>
        public void GetConfigurationData()
        {
            if (!PublicUtility.StartProjectFlag) return;
            while (CheckUseConfigFlag)
            {
                Thread.Sleep(100);
            }

            CheckUseConfigFlag = true;

            try
            {
                // ConfigurationData is passed by reference to ResetDataSet, then ReadXml fills it
                // from the file; a ReadXml exception reaches the caller after the finally block
                // clears the flag.
                PublicUtility.GetInstance().ResetDataSet(ref ConfigurationData);
                ConfigurationData.ReadXml(XML_CONFIG_PATH);
            }
            finally
            {
                // Cleared in finally so that a failed read does not leave other callers sleeping
                // forever.
                CheckUseConfigFlag = false;
            }
        }

        /// <summary>
        /// 取得這個key的值
        /// </summary>
        /// <param name="paramKey">key值</param>
        /// <returns>回傳的值</returns>
        public string AppSettings(string paramKey)
        {
            if (!PublicUtility.StartProjectFlag) return "";
            // The lock is taken on the key string itself; calls with other key strings are kept
            // apart only by the busy flag below.
            lock (paramKey)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100);
                }

                CheckUseConfigFlag = true;

                string ReturnValue = "";

                // Example: with a column Timeout whose row-0 cell is "30", AppSettings("Timeout")
                // returns "30", or "60" after AddUserDefinitionConfiguration("Timeout", "60"); a
                // key that is not a column throws ExceptionNullReference even when it is in the
                // override dictionary.
                try
                {
                    // The data is loaded directly here, because GetConfigurationData would wait
                    // on the flag this method has already set.
                    if (ConfigurationData == null)
                    {
                        PublicUtility.GetInstance().ResetDataSet(ref ConfigurationData);
                        ConfigurationData.ReadXml(XML_CONFIG_PATH);
                    }

                    if (ConfigurationData == null) GetConfigurationData();

                    // 參數不在組態內則拋出異常
                    if (!ConfigurationData.Tables["ProjectConfig"].Columns.Contains(paramKey))
                        throw new ExceptionNullReference("指定的設定值不在組態內");

                    // 優先使用UserDefinitionConfigurationData中的資料
                    if (UserDefinitionConfigurationData.ContainsKey(paramKey))
                        ReturnValue = UserDefinitionConfigurationData[paramKey].ToString();
                    else
                        ReturnValue = ConfigurationData.Tables["ProjectConfig"].Rows[0][paramKey].ToString();

                    CheckUseConfigFlag = false;
                }
                finally
                {
                    // Also runs on the throw path, so an unknown key does not leave the flag set.
                    CheckUseConfigFlag = false;
                }

                return ReturnValue;
            }
        }

        /// <summary>
        /// 設定Config內的key值
        /// </summary>
        /// <param name="paramKey">key值</param>
        /// <param name="paramValue">value值</param>
        public void SetConfigValue(string paramKey, string paramValue)
        {
            if (!PublicUtility.StartProjectFlag) return;
            lock (paramKey)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100);
                }
                CheckUseConfigFlag = true;
                try
                {
                    if (ConfigurationData == null)
                    {
                        PublicUtility.GetInstance().ResetDataSet(ref ConfigurationData);
                        ConfigurationData.ReadXml(XML_CONFIG_PATH);
                    }

                    if (ConfigurationData == null) GetConfigurationData();

                    // 如參數沒有存在，就新增欄位
                    if (!ConfigurationData.Tables["ProjectConfig"].Columns.Contains(paramKey))
                        ConfigurationData.Tables["ProjectConfig"].Columns.Add(paramKey, typeof(string)).DefaultValue = "";

                    // Only row 0 is written, so the ProjectConfig table must already hold at least
                    // one row.
                    ConfigurationData.Tables["ProjectConfig"].Rows[0][paramKey] = paramValue;

                    // Rewrites the whole file from the in-memory DataSet, including any column
                    // added above; override dictionary entries are never saved.
                    ConfigurationData.WriteXml(XML_CONFIG_PATH);
                    CheckUseConfigFlag = false;
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }
            }
        }

        /// <summary>
        /// 新增使用者自定義的組態設定
        /// </summary>
        /// <param name="paramKey">key值</param>
        /// <param name="paramValue">value值</param>
        public void AddUserDefinitionConfiguration(string paramKey, string paramValue)
        {
            if (!PublicUtility.StartProjectFlag) return;
            // Overrides live only in memory and shadow file values in AppSettings; the key must
            // still exist as an XML column, or AppSettings throws.
            if (UserDefinitionConfigurationData.ContainsKey(paramKey))
                UserDefinitionConfigurationData[paramKey] = paramValue;
            else
                UserDefinitionConfigurationData.Add(paramKey, paramValue);
        }

        /// <summary>
        /// 移除使用者自定義的組態設定
        /// </summary>
        /// <param name="paramKey">key值</param>
        public void RemoveUserDefinitionConfiguration(string paramKey)
        {
            // Runs even when StartProjectFlag is false; removing a key that is absent does
            // nothing.
            if (UserDefinitionConfigurationData.ContainsKey(paramKey))
                UserDefinitionConfigurationData.Remove(paramKey);
        }
    }
}
