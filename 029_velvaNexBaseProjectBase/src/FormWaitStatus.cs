namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// Passed to IErrorHandler.HandleProcessStatus.
    /// </summary>
    public enum FormWaitStatus
    {
        /// <summary>
        /// 系統忙碌中
        /// </summary>
        Busy,
        /// <summary>
        /// 系統閒置中
        /// </summary>
        Idle,
    }
}
