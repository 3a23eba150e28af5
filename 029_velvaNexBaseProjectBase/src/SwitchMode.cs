namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// start:啟動,stop:取消
    /// </summary>
    public enum SwitchMode
    {
        /// <summary>
        /// start is 0 and stop is 1.
        /// </summary>
        start, stop
    }
}
