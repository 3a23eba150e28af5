namespace velvaNex.Base.ProjectBase.ProjectException
{
    using System;
    using System.Web.UI;
    using System.Windows.Forms;

    public interface IExceptionHandler
    {
        /// <summary>
        /// 適用於ASP.Net 的例外處理
        /// </summary>
        /// <param name="paramException"></param>
        /// <param name="paramFunctionName"></param>
        /// <param name="paramPage"></param>
        void HandlerException(Exception paramException, string paramFunctionName, ref Page paramPage);
        /// <summary>
        /// Same as the overload above, with a flag that controls whether a message is shown on the
        /// page.
        /// </summary>
        void HandlerException(Exception paramException, string paramFunctionName, ref Page paramPage, bool paramShowMessage);


        /// <summary>
        /// 適用於 Window From 的 Exception 處理
        /// </summary>
        /// <param name="paramException"></param>
        /// <param name="paramFunctionName"></param>
        /// <param name="paramForm"></param>
        void HandlerException(Exception paramException, string paramFunctionName, ref Form paramForm);
        /// <summary>
        /// Same as the overload above, with a flag that controls whether a message is shown on the
        /// form.
        /// </summary>
        void HandlerException(Exception paramException, string paramFunctionName, ref Form paramForm, bool paramShowMessage);

        /// <summary>
        /// 通用的 Exception 處理模式
        /// </summary>
        /// <param name="paramException"></param>
        /// <param name="paramFunctionName"></param>
        void HandlerException(Exception paramException, string paramFunctionName);
        /// <summary>
        /// Same as the overload above, with a flag that controls whether the stack trace is
        /// included.
        /// </summary>
        void HandlerException(Exception paramException, string paramFunctionName, bool paramShowStackTrace);

        /// <summary>
        /// 將 Inner Exception 由內往外組裝成完整 Exception 訊息
        /// </summary>
        /// <param name="paramException">Exception</param>
        /// <returns>[string]Exception 訊息</returns>
        string GetExceptionAllStackTrace(Exception paramException);

        /// <summary>
        /// 啟動系統預設清除過期資料的服務
        /// </summary>
        void StartClearOverdueDataService();

        /// <summary>
        /// 啟動時自動刪除過期 30 天的錯誤記錄
        /// </summary>
        void ClearOverdueData();

        /// <summary>
        /// 啟動時自動刪除過期指定天數錯誤記錄(Web Service 環境使用)
        /// </summary>
        /// <param name="paramOverdueDay">有效天數</param>
        void ClearOverdueData(int paramOverdueDay);
    }
}
