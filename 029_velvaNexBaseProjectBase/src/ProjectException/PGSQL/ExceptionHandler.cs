/*
 * Records exceptions through one process-wide instance from GetInstance, so its text builders and
 * database object are shared by every caller. Each HandlerException overload ends in the
 * three-argument one. That overload, under a lock on the shared CommandText builder, rebuilds
 * ExceptionData, logs the exception and may insert a row. The Page overloads add a session-based
 * error code and show ExceptionData in a browser message box. The Form overloads show the message
 * and stack trace in a MessageBox. A separate purge deletes old rows, either when called or daily
 * from a background thread that is started once.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Windows.Forms;
using System.Web.UI;
using System.Threading;
using System.Configuration;
using System.Text;
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.Utility;
using System.Data;

namespace velvaNex.Base.ProjectBase.ProjectException.PGSQL
{
    /// <summary>
    /// PostgreSQL twin of the Oracle exception handler: logs through LogHandler, then writes a row
    /// to tb_system_exception when appSetting SAVE_EXCEPTION_LOG is "Y".
    /// </summary>
    public class ExceptionHandler : IExceptionHandler
    {
        private const int OVERDUE_DAY = 7;
        private const string TABLE_NAME = "tb_system_exception";
        private static IExceptionHandler ExceptionInstance = null;
        /// <summary>
        /// The Type object itself is the lock that GetInstance takes.
        /// </summary>
        private static object UtilityLock = typeof(ExceptionHandler);
        /// <summary>
        /// Both builders belong to the single instance and are reused by every call, so they are
        /// only written while CommandText is locked.
        /// </summary>
        private StringBuilder ExceptionData = new StringBuilder();
        private StringBuilder CommandText = new StringBuilder();
        private string ErrorCode = "";
        private readonly bool IS_SAVE_DB = true;
        /// <summary>
        /// This is 0 until StartClearOverdueDataService swaps in 1 with Interlocked.Exchange.
        /// </summary>
        private int ClearServiceStarted = 0;
        /// <summary>
        /// This is created on first use by BuildDataObject, which is called only before a database
        /// insert or purge.
        /// </summary>
        private DBBase DataObject = null;

        /// <summary>
        /// 異常處理
        /// </summary>
        private ExceptionHandler()
        {
        }

        /// <summary>
        /// 取得 Singleton 化初始值
        /// </summary>
        /// <returns></returns>
        public static IExceptionHandler GetInstance()
        {
            // The lock keeps two threads racing on the first call from each building an instance.
            lock (UtilityLock)
            {
                if (ExceptionInstance == null) ExceptionInstance = new ExceptionHandler();
                return ExceptionInstance;
            }
        }

        private void BuildDataObject()
        {
            if (DataObject == null) DataObject = new DBBase();
        }

        /// <summary>
        /// 網站異常處理
        /// </summary>
        /// <param name="Page">當前的控制項</param>
        /// <param name="FunctionName">函數名稱</param>
        /// <param name="Exception">異常類</param>
        public void HandlerException(Exception paramException, string paramFunctionName, ref Page paramPage)
        {
            HandlerException(paramException, paramFunctionName, ref paramPage, true);
        }

        /// <summary>
        /// 重載版本
        /// </summary>
        /// <param name="Page">當前的控制項</param>
        /// <param name="FunctionName">函數名稱</param>
        /// <param name="paramException">異常類</param>
        /// <param name="paramShowMessage">是否秀出異常訊息</param>
        public void HandlerException(Exception paramException, string paramFunctionName, ref Page paramPage, bool paramShowMessage)
        {
            string ExceptionURL = "?";

            lock (CommandText)
            {
                // This is the session id followed by the current time down to five
                // fractional-second digits.
                ErrorCode = paramPage.Session.SessionID + DateTime.Now.ToString("yyyyMMddHHmmssfffff");
                // Stack trace is left out on the web path, so the message box text does not hold it.
                HandlerException(paramException, paramFunctionName, false);
                ExceptionURL = paramPage.Request.Url.AbsoluteUri.IndexOf("?") < 0 ? "?" : "&";

                // Reads the shared ExceptionData while the lock is held, so it is this call's text.
                if (paramShowMessage) ScriptUtility.GetInstance().ShowMessageBox(paramPage, ExceptionData.ToString(), null);
            }
        }

        /// <summary>
        /// WindowForm 異常處理
        /// </summary>
        /// <param name="paramOwner"></param>
        /// <param name="FunctionName"></param>
        /// <param name="paramException"></param>
        /// <param name="paramPage"></param>
        public void HandlerException(Exception paramException, string paramFunctionName, ref Form paramForm)
        {
            HandlerException(paramException, paramFunctionName, ref paramForm, true);
        }

        /// <summary>
        /// WindowForm 異常處理
        /// </summary>
        /// <param name="Owner">視窗父元件</param>
        /// <param name="FunctionName">函數名稱</param>
        /// <param name="Exception">異常類</param>
        public void HandlerException(Exception paramException, string paramFunctionName, ref Form paramForm, bool paramShowMessage)
        {
            // ExceptionData keeps the stack trace here, and the MessageBox below reads the message
            // and trace straight from the exception rather than from ExceptionData.
            HandlerException(paramException, paramFunctionName, true);

            // 處理異常資訊
            if (paramShowMessage) MessageBox.Show("錯誤訊息：\n---------------------------------\n" + paramException.Message
                                                  + "\n\n錯誤追蹤：\n---------------------------------\n" + paramException.StackTrace, "錯誤訊息", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// 一般原本應用異常處理
        /// </summary>
        /// <param name="FunctionName">函數名稱</param>
        /// <param name="Exception">異常類</param>
        public void HandlerException(Exception paramException, string paramFunctionName)
        {
            // With no session to draw on, the error code is the timestamp alone.
            ErrorCode = DateTime.Now.ToString("yyyyMMddHHmmssfffff");
            HandlerException(paramException, paramFunctionName, true);
        }

        /// <summary>
        /// 異常處理
        /// </summary>
        /// <param name="Owner">擁有此元件的物件(Page,Windows Form,ASP.Net Control,Windows Control)</param>
        /// <param name="FunctionName">函數名稱</param>
        /// <param name="Exception">異常類</param>
        /// <param name="ShowMessageBox">是否秀出訊息對話窗，提供給非使用者互動介面物件(Web Service,DAO,DBBase)使用後可取得Message欄位.</param>
        public void HandlerException(Exception paramException, string paramFunctionName, bool paramShowStackTrace)
        {
            // Locking on the shared builder serialises every call that writes ExceptionData and
            // CommandText.
            lock (CommandText)
            {
                // Clearing both builders first keeps text from the previous call out of this one.
                ExceptionData.Length = 0;
                CommandText.Length = 0;

                ExceptionData.AppendLine("Message Title：" + paramFunctionName);
                ExceptionData.AppendLine("Message Data：" + paramException.Message);
                if (paramShowStackTrace) ExceptionData.AppendLine("Message StackTrace：" + paramException.StackTrace);

                // Logging comes before the appSetting check, so LogHandler receives every
                // exception even when no row is written.
                LogHandler.GetInstance("").HandleExceptionLog(paramFunctionName, paramException);

                // 如果選擇不存取DB，則結束存取資料庫的動作，隱含：使用此功能時，請不要覆寫CacheUtility.RuntimeHandler，以避免執行時產生無窮遞迴.
                if (!IS_SAVE_DB || ConfigurationManager.AppSettings["SAVE_EXCEPTION_LOG"] != "Y") return;

                // The database object is only built once saving is confirmed, so a process that
                // never saves opens none.
                BuildDataObject();

                List<IDbDataParameter> Params = new List<IDbDataParameter>();

                // occur_datetime comes from the database server's now(), not the application's
                // clock.
                CommandText.Append("INSERT INTO tb_system_exception (occur_datetime, function_name, error_message, error_exception, ip) VALUES ( ");
                CommandText.Append("now(), :function_name, :error_message, :error_exception, :ip) ");

                Params.Add(DataObject.Base_GetDbParamInstance(":function_name", paramFunctionName));
                Params.Add(DataObject.Base_GetDbParamInstance(":error_message", paramException.Message.ToString()));
                // This stores only the innermost exception's message and trace; see
                // GetExceptionAllStackTrace.
                Params.Add(DataObject.Base_GetDbParamInstance(":error_exception", GetExceptionAllStackTrace(paramException)));
                Params.Add(DataObject.Base_GetDbParamInstance(":ip", PublicUtility.GetInstance().GetLocalHostIP()));

                // The insert is not wrapped in a try, so a failure here propagates to whoever
                // called HandlerException, with the lock released on the way out.
                DataObject.ExecuteNonQuery(CommandText.ToString(), Params);
            }
        }

        /// <summary>
        /// 取得所有的堆疊資訊
        /// </summary>
        /// <param name="paramException"></param>
        /// <returns></returns>
        public string GetExceptionAllStackTrace(Exception paramException)
        {
            StringBuilder ExceptionAllMessage = new StringBuilder();

            // The recursion descends to the innermost exception and only that one contributes
            // text. For A wrapping B wrapping C, the result is C's message and trace, with one
            // extra line break added for each wrapping level.
            if (paramException.InnerException == null)
                ExceptionAllMessage.AppendLine("Message:\n" + paramException.Message + "\n--------------------\n" + paramException.StackTrace + "\n");
            else
                ExceptionAllMessage.AppendLine(GetExceptionAllStackTrace(paramException.InnerException));

            return ExceptionAllMessage.ToString();
        }

        /// <summary>
        /// 啟動一個Clear過期資料的Service，每天Clear 7天以前的資料
        /// </summary>
        public void StartClearOverdueDataService()
        {
            // When database saving is off there is nothing to purge, so no thread is started.
            if (!IS_SAVE_DB) return;

            // Background thread looping forever; only the first call to this method starts it.
            if (Interlocked.Exchange(ref ClearServiceStarted, 1) == 1) return;
            Thread ClearOverdueDataThread = new Thread(HandleClearOverdueData);
            ClearOverdueDataThread.IsBackground = true;
            ClearOverdueDataThread.Start();
        }

        private void HandleClearOverdueData()
        {
            while (true)
            {
                try
                {
                    // The first purge runs as soon as the thread starts, and each later purge runs
                    // a day after the previous one ends.
                    ClearOverdueData();
                }
                catch (Exception ex)
                {
                    // A failed purge is only printed, and the loop carries on to the next day's
                    // attempt.
                    Console.WriteLine(ex.ToString());
                }
                // 86400000 ms is 24 hours.
                Thread.Sleep(86400000);
            }
        }

        /// <summary>
        /// Clear過期資料，預設七天
        /// </summary>
        public void ClearOverdueData()
        {
            ClearOverdueData(OVERDUE_DAY);
        }

        /// <summary>
        /// Clear過期資料，自行決定天數
        /// </summary>
        /// <param name="paramOverdueDay">指定天數</param>
        public void ClearOverdueData(int paramOverdueDay)
        {
            BuildDataObject();

            // This local builder hides the shared CommandText field, so a purge neither disturbs
            // nor locks the text used by HandlerException.
            StringBuilder CommandText = new StringBuilder();
            List<IDbDataParameter> Params = new List<IDbDataParameter>();

            CommandText.AppendLine("DELETE FROM tb_system_exception ");
            CommandText.AppendLine("WHERE occur_datetime < :overdue_datetime ");

            // With 7 days and a run at noon, rows before noon seven days earlier are deleted. A
            // count of 0 deletes every row older than now, and a negative count moves the cutoff
            // into the future.
            Params.Add(DataObject.Base_GetDbParamInstance(":overdue_datetime", DateTime.Now.AddDays(-paramOverdueDay)));

            DataObject.ExecuteNonQuery(CommandText.ToString(), Params);
            CommandText.Length = 0;
            CommandText = null;
        }
    }
}
