namespace Core.DataObject.DataCheck
{
    /// <summary>
    /// Chooses how a failed check is shown to the user.
    /// </summary>
    public enum ShowErrorMethod
    {
        ErrorProvider,
        MessageBox
    }

    public interface IDataChecker
    {
        /// <summary>
        /// 数据检查
        /// 调用该方法，用户不会提示信息
        /// </summary>
        bool CheckData();

        /// <summary>
        /// 数据检查
        /// 提供友好的错误提示信息
        /// </summary>
        bool CheckDataAndShowError();
    }
}
