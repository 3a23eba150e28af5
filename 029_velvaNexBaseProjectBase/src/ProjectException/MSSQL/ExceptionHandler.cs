/*
 * Records exceptions for the SQL Server setup. Every HandlerException overload ends in the
 * (exception, name, bool) version, which builds a message in the shared ExceptionData builder,
 * prints it to the console, inserts a row into TB_SystemException and then hands the exception to
 * LogHandler. The web overloads prefix the error code with the session ID and can show
 * ExceptionData on the page through ScriptUtility; the Windows Forms overloads show a MessageBox
 * built directly from the exception. One instance is shared through GetInstance, and HandlerLock
 * serialises use of the shared builders. StartClearOverdueDataService starts a background thread
 * that deletes rows older than seven days once a day.
 */
using System;
using System.Collections.Generic;
using System.Text;
using velvaNex.Base.ProjectBase.Base;
using System.Windows.Forms;
using System.Web;
using System.Web.UI;
using System.Threading;
using System.Data;
using velvaNex.Base.ProjectBase.Utility;

namespace velvaNex.Base.ProjectBase.ProjectException.MSSQL
{
    public class ExceptionHandler : IExceptionHandler // MSSQL
    {
        /// <summary>
        /// Age in days used by the parameterless ClearOverdueData.
        /// </summary>
        private const int OVERDUE_DAY = 7;
        private const string TABLE_NAME = "TB_SystemException";
        private static IExceptionHandler ExceptionInstance = null;
        private static object UtilityLock = typeof(ExceptionHandler);
        /// <summary>
        /// Text of the most recently handled exception; the page overload reads it after the core
        /// overload has filled it.
        /// </summary>
        private StringBuilder ExceptionData = new StringBuilder();
        /// <summary>
        /// Reused INSERT buffer, emptied at the start of each handled exception.
        /// </summary>
        private StringBuilder CommandText = new StringBuilder();
        private string ErrorCode = "";
        /// <summary>
        /// Never reassigned, so the database branches below always run.
        /// </summary>
        private readonly bool IS_SAVE_DB = true;
        private DBBase DataObject = new DBBase();
        /// <summary>
        /// Guards ExceptionData, CommandText and IsClearServiceStarted.
        /// </summary>
        private readonly object HandlerLock = new object();
        private bool IsClearServiceStarted = false;

        /// <summary>
        /// 異常處理
        /// </summary>
        private ExceptionHandler()
        { }

        /// <summary>
        /// 取得 Singleton 化初始值
        /// </summary>
        /// <returns></returns>
        public static IExceptionHandler GetInstance()
        {
            lock (UtilityLock)
            {
                if (ExceptionInstance == null) ExceptionInstance = new ExceptionHandler();
                return ExceptionInstance;
            }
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

            lock (HandlerLock)
            {
                // The code is the session ID followed by a 19-digit local timestamp.
                ErrorCode = paramPage.Session.SessionID + DateTime.Now.ToString("yyyyMMddHHmmssfffff");
                // HandlerLock is reentrant, so the core overload can take it while this method
                // holds it; false leaves the stack trace out of the text shown on the page.
                HandlerException(paramException, paramFunctionName, false);
                ExceptionURL = paramPage.Request.Url.AbsoluteUri.IndexOf("?") < 0 ? "?" : "&";

                // Shows the shared ExceptionData, read while the handler lock is held.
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
            // Not wrapped in an outer lock; the dialog text comes from the exception rather than
            // ExceptionData, so it includes the stack trace.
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
            ErrorCode = DateTime.Now.ToString("yyyyMMddHHmmssfffff");
            // The stack trace is included in ExceptionData on this path.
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
            // Lock is shared by all calls on this instance, so the shared builders are used by one
            // call at a time.
            lock (HandlerLock)
            {
                // Both builders are emptied so that no text from the previous exception carries
                // over.
                ExceptionData.Length = 0;
                CommandText.Length = 0;

                ExceptionData.AppendLine("Message Title：" + paramFunctionName);
                ExceptionData.AppendLine("Message Data：" + paramException.Message);
                if (paramShowStackTrace) ExceptionData.AppendLine("Message StackTrace：" + paramException.StackTrace);

                // Printed before the database insert, so the text still appears if the insert
                // throws.
                Console.WriteLine(ExceptionData.ToString());

                // 如果選擇不存取DB，則結束存取資料庫的動作，隱含：使用此功能時，請不要覆寫CacheUtility.RuntimeHandler，以避免執行時產生無窮遞迴.
                if (!IS_SAVE_DB) return;

                List<IDbDataParameter> Params = new List<IDbDataParameter>();

                // GetDate() stamps the row with the database server's time; the other values are
                // passed as parameters.
                CommandText.Append("INSERT INTO TB_SystemException (OccurDatetime, FunctionName, ErrorMessage, ErrorException, IP) VALUES ( ");
                CommandText.Append("GetDate(), @FunctionName, @ErrorMessage, @ErrorException, @IP); ");

                Params.Add(DataObject.Base_GetDbParamInstance("@FunctionName", paramFunctionName));
                Params.Add(DataObject.Base_GetDbParamInstance("@ErrorMessage", paramException.Message.ToString()));
                // The full trace text comes from the innermost exception; see
                // GetExceptionAllStackTrace.
                Params.Add(DataObject.Base_GetDbParamInstance("@ErrorException", GetExceptionAllStackTrace(paramException)));
                Params.Add(DataObject.Base_GetDbParamInstance("@IP", PublicUtility.GetInstance().GetLocalHostIP()));

                // If the insert throws, the exception leaves this method and LogHandler is not
                // called.
                DataObject.ExecuteNonQuery(CommandText.ToString(), Params);
                LogHandler.GetInstance("").HandleExceptionLog(paramFunctionName, paramException);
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

            // Recurses through InnerException and records only the innermost message and trace;
            // outer levels add only line breaks. E.g. A wrapping B wrapping C yields C's message
            // and trace.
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
            if (!IS_SAVE_DB) return;

            // The check and the set happen under the lock, so concurrent callers start at most one
            // thread; the thread itself is created after the lock is released.
            lock (HandlerLock)
            {
                if (IsClearServiceStarted) return;
                IsClearServiceStarted = true;
            }

            // Background thread with an endless loop; started only once.
            Thread ClearOverdueDataThread = new Thread(HandleClearOverdueData);
            ClearOverdueDataThread.IsBackground = true;
            ClearOverdueDataThread.Start();
        }

        private void HandleClearOverdueData()
        {
            // The first cleanup runs at once, then every 86,400,000 ms (24 hours); a failure is
            // printed and the loop continues.
            while (true)
            {
                try
                {
                    ClearOverdueData();
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.ToString());
                }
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
            StringBuilder CommandText = new StringBuilder();
            List<IDbDataParameter> Params = new List<IDbDataParameter>();

            CommandText.AppendLine("DELETE FROM TB_SystemException ");
            CommandText.AppendLine("WHERE OccurDatetime < @OverdueDatetime;");

            // The cutoff is local time now minus the given days: 7 removes rows more than a week
            // old, 0 removes every row older than now, and a negative value moves the cutoff into
            // the future.
            Params.Add(DataObject.Base_GetDbParamInstance("@OverdueDatetime", DateTime.Now.AddDays(-paramOverdueDay)));

            DataObject.ExecuteNonQuery(CommandText.ToString(), Params);
            CommandText.Length = 0;
            CommandText = null;
        }
    }
}
