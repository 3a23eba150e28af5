/*
 * Keeps one shared instance that caches every row of the system error-code table in memory and
 * looks up messages by code. The private constructor loads the table once. GetErrorMessage reads
 * from that cache and reloads it if it is null. GetExceptionMessage skips the cache and queries
 * the exception log table on every call. GetErrorCodeData and GetErrorMessage both hold DataLock
 * and set CheckUseConfigFlag while they work, so on one instance a reload and a lookup never
 * overlap.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using velvaNex.Base.ProjectBase.Base;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// 錯誤訊息工具
    /// </summary>
    public class ErrorCodeUtility
    {
        /// <summary>
        /// 設置單例錯誤訊息工具
        /// </summary>
        private static ErrorCodeUtility UtilityObject = null;
        /// <summary>
        /// 設置線程LOCK專用參數
        /// </summary>
        private static object UtilityLock = typeof(MenuUtility);

        /// <summary>
        /// 常數:參數名稱
        /// </summary>
        private const string CONST_NAME = "config_name";

        /// <summary>
        /// 常數:參數值
        /// </summary>
        private const string CONST_VALUE = "config_value";
        
        /// <summary>
        /// 常數:參數內容
        /// </summary>
        private const string CONST_CONTENT = "config_string";

        /// <summary>
        /// 表:系統錯誤訊息
        /// </summary>
        private System.Data.DataTable UtilityData = null;

        /// <summary>
        /// 檢查使用DataTable標記
        /// </summary>
        private bool CheckUseConfigFlag = false;

        /// <summary>
        /// 資料表存取LOCK專用參數
        /// </summary>
        private readonly object DataLock = new object();

        /// <summary>
        /// 字串建構器物件
        /// </summary>
        private StringBuilder CommandText = new StringBuilder();
        
        /// <summary>
        /// 資料庫物件
        /// </summary>
        private DBBase DataObject = new DBBase();

        /// <summary>
        /// 錯誤訊息新建子
        /// </summary>
        private ErrorCodeUtility()
        {
            // The cache is filled during construction. A database failure here propagates out of
            // the first GetInstance call, no instance is stored, and the next call tries again.
            GetErrorCodeData();
        }

        /// <summary>
        /// 取得單例物件
        /// </summary>
        /// <returns></returns>
        public static ErrorCodeUtility GetInstance()
        {
            // Creation happens under the static lock, so concurrent first calls build only one
            // instance.
            lock (ErrorCodeUtility.UtilityLock)
            {
                if (ErrorCodeUtility.UtilityObject == null)
                    ErrorCodeUtility.UtilityObject = new ErrorCodeUtility();
                return ErrorCodeUtility.UtilityObject;
            }
        }

        /// <summary>
        /// 取得錯誤訊息檔
        /// </summary>
        public void GetErrorCodeData()
        {
            lock (DataLock)
            {
                // The flag is set only while one of the two locked methods is working. This loop
                // waits in 100 ms steps for as long as it stays set.
                while (CheckUseConfigFlag)
                {
                    System.Threading.Thread.Sleep(100);
                }
                CheckUseConfigFlag = true;
                try
                {
                    //清空DataTable
                    Utility.PublicUtility.GetInstance().ResetDataTable(ref UtilityData);
                    //清空SQL
                    CommandText.Length = 0;
                    //取得資料庫中全部錯誤代碼
                    CommandText.Append("SELECT ErrorCode, ErrorMessage, ErrorType FROM TbSystemErrorCode;");
                    //查詢資料語法
                    UtilityData = DataObject.GetDataTableBySql(CommandText.ToString());
                }
                finally
                {
                    // The finally block clears the SQL buffer and the flag even when the query
                    // throws, so later calls do not wait forever.
                    CommandText.Length = 0;
                    CheckUseConfigFlag = false;
                }
            }
        }

        /// <summary>
        /// 取得錯誤訊息
        /// </summary>
        /// <param name="paramErrorCode">參數:錯誤代碼</param>
        /// <returns>錯誤訊息</returns>
        public string GetErrorMessage(string paramErrorCode)
        {
            // The lock is taken on the shared data lock of this instance.
            lock (DataLock)
            {
                while (CheckUseConfigFlag)
                {
                    System.Threading.Thread.Sleep(100);
                }
                CheckUseConfigFlag = true;
                try
                {
                    if (UtilityData == null)
                    {
                        // The flag must be cleared before the nested reload, because
                        // GetErrorCodeData waits while it is set. This thread already holds
                        // DataLock, and Monitor locks are re-entrant, so the nested lock is
                        // granted at once.
                        CheckUseConfigFlag = false;
                        GetErrorCodeData();
                        CheckUseConfigFlag = true;
                    }
                    // Stored codes are trimmed and lower-cased, but the argument is only
                    // lower-cased. So "e001" matches a stored " E001 ", while " e001" matches
                    // nothing.
                    string[] Result = UtilityData.AsEnumerable().Where(Row => Row["ErrorCode"].ToString().Trim().ToLower() == paramErrorCode.ToLower())
                        .Select(Row => Row["ErrorMessage"].ToString()).ToArray();
                    // If several rows share a code, the first one in table order wins. No match
                    // returns an empty string.
                    if (Result.GetLength(0) > 0)
                    {
                        return Result[0];
                    }
                    else
                    {
                        return "";
                    }
                }
                finally
                {
                    CheckUseConfigFlag = false;
                }
            }
        }

        /// <summary>
        /// 取得Exception訊息
        /// </summary>
        /// <param name="paramExceptionErrorCode">參數:Exception錯誤代碼</param>
        /// <returns>錯誤訊息</returns>
        public string GetExceptionMessage(string paramExceptionErrorCode)
        {
            StringBuilder SqlCommand = new StringBuilder();
            DataTable ResultData = new DataTable();
            List<IDbDataParameter> SqlParameters = new List<IDbDataParameter>();

            // TOP 1 with the descending order returns only the newest log entry for the code, so
            // the Single call below always sees one row.
            SqlCommand.AppendLine("SELECT TOP 1 * FROM TbSystemException ");
            SqlCommand.AppendLine("WHERE ErrorCode = @ErrorCode ");
            SqlCommand.AppendLine("ORDER BY InsertDatetime DESC; ");

            // A null code is sent as an empty string.
            SqlParameters.Add(new System.Data.SqlClient.SqlParameter("@ErrorCode", (object)paramExceptionErrorCode ?? ""));

            ResultData = DataObject.GetDataTableBySql(SqlCommand.ToString(), SqlParameters);

            // The result joins the entry's time, message and stack trace, each under a label and
            // separated by blank lines.
            if (ResultData.Rows.Count > 0)
                return ResultData.AsEnumerable().Select(Row => "發生時間：" + Row["InsertDatetime"].ToString() +
                    "\n\n錯誤訊息：\n" + Row["ErrorMessage"].ToString() +
                    "\n\n錯誤追蹤：\n" + Row["ErrorException"].ToString()).Single();
            else
                return "";
        }
    }
}
