/*
 * Contract for business logic that reports errors through an assignable IErrorHandler and says
 * whether an error stops the transaction.
 */
namespace velvaNex.Base.ProjectBase.Base
{
    using velvaNex.Base.ProjectBase.Utility;

    public interface IBusinessLogicBase
    {
        IErrorHandler ErrorHandler { get; set; }

        /// <summary>
        /// 設定錯誤訊息
        /// </summary>
        /// <param name="paramMessage"></param>
        /// <returns>是否中斷交易</returns>
        bool SetErrorToErrorHandler(string paramMessage);

    }
}
