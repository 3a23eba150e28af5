/*
 * Caches the rows of TbSystemMenu in a DataTable and maps the last segment of a web page's URL to
 * a menu title. The single instance loads the table in its constructor, and GetConfigurationData
 * reloads it on demand. Loading and lookup both hold DataLock and also wait on and set
 * CheckUseConfigFlag, so a reload and a lookup never overlap.
 */
using velvaNex.Base.ProjectBase.Base;

using System;
using System.Text;
using System.Data;
using System.Threading;
using System.Web.UI;

namespace velvaNex.Base.ProjectBase.Utility
{
    public class MenuUtility
    {
        private const string CONST_NAME = "config_name";
        private const string CONST_VALUE = "config_value";
        private const string CONST_CONTENT = "config_string";

        /// <summary>
        /// Null until the first load; after a load it holds the query result, or an empty table if
        /// the query threw.
        /// </summary>
        private DataTable MenuUtilityData = null;
        /// <summary>
        /// Busy flag shared by the loader and the lookup; callers check and set it while holding
        /// DataLock.
        /// </summary>
        private bool CheckUseConfigFlag = false;
        private readonly object DataLock = new object();

        /// <summary>
        /// Reused SQL buffer, emptied before and after each query.
        /// </summary>
        private StringBuilder CommandText = new StringBuilder();
        private DBBase DataObject = new DBBase();

        /// <summary>
        /// Loading happens here, so the first GetInstance call runs a database query while holding
        /// UtilityLock.
        /// </summary>
        private MenuUtility()
        {
            GetConfigurationData();
        }

        private static MenuUtility MenuUtilityObject = null;
        private static object UtilityLock = typeof(MenuUtility);
        public static MenuUtility GetInstance()
        {
            lock (UtilityLock)
            {
                if (MenuUtilityObject == null)
                    MenuUtilityObject = new MenuUtility();

                return MenuUtilityObject;
            }
        }

        public void GetConfigurationData()
        {
            lock (DataLock)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100); //檢查中則進行等待
                }
                CheckUseConfigFlag = true; //確認要檢查時紀錄

                try
                {
                    // The old table is disposed and replaced by an empty one first. If the query
                    // then throws, the cache is left empty rather than holding the previous rows.
                    PublicUtility.GetInstance().ResetDataTable(ref MenuUtilityData);
                    CommandText.Length = 0;
                    CommandText.Append("SELECT Title, Description, Url, FunctionId FROM TbSystemMenu;");
                    MenuUtilityData = DataObject.GetDataTableBySql(CommandText.ToString());
                }
                finally
                {
                    CommandText.Length = 0;
                    // Clearing the flag in finally keeps a failed query from leaving later callers
                    // sleeping on it.
                    CheckUseConfigFlag = false;
                }
            }
        }

        /// <summary>
        /// Checks, ignoring case, whether a row's Url contains the request's last URL segment. The
        /// first matching row in table order wins, and "" is returned when none match. Example: a
        /// request for /Admin/UserList.aspx gives the segment UserList.aspx, which matches a row
        /// whose Url is ~/admin/userlist.aspx.
        /// </summary>
        public string GetPageTitle(System.Web.UI.Page paramPage)
        {
            // Locks on the shared data lock, so lookups and reloads never run at the same time.
            lock (DataLock)
            {
                while (CheckUseConfigFlag)
                {
                    Thread.Sleep(100); //檢查中則進行等待
                }
                CheckUseConfigFlag = true;//確認要檢查時紀錄

                string TitleName = "";
                bool IsFindOK = false;
                try
                {
                    if (MenuUtilityData == null)
                    {
                        // The flag is dropped around the nested load for a reason. This thread
                        // already holds the reentrant DataLock and has set the flag, so
                        // GetConfigurationData would otherwise sleep on it forever. The flag is
                        // set again afterwards so the finally below still clears a flag this
                        // method owns.
                        CheckUseConfigFlag = false;
                        GetConfigurationData();
                        CheckUseConfigFlag = true;
                    }

                    for (int i = 0; i <= MenuUtilityData.Rows.Count - 1; i++)
                    {
                        if (MenuUtilityData.Rows[i]["Url"].ToString().ToUpper().Contains(paramPage.Request.Url.Segments[paramPage.Request.Url.Segments.Length - 1].ToUpper()))
                        {
                            TitleName = MenuUtilityData.Rows[i]["Title"].ToString();
                            IsFindOK = true;
                            break;
                        }
                    }
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }

                if (IsFindOK)
                    return TitleName;
                else
                    return "";
            }
        }
    }
}
