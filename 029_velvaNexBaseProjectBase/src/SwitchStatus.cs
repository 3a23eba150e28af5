namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// Open:開啟,Close:關閉
    /// </summary>
    public enum SwitchStatus
    {
        /// <summary>
        /// Open is 0 and Close is 1.
        /// </summary>
        Open, Close
    }
}
