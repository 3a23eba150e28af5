/*
 * Receives error messages with a ref cancel flag, and progress with a wait status and message.
 */
namespace velvaNex.Base.ProjectBase.Utility
{
    public interface IErrorHandler
    {
        void HandleError(string paramErrorMessage, ref bool paramIsCancel);

        void HandleProcessStatus(FormWaitStatus paramWaitStatus, int paramProgress, string paramMessae);
    }
}
