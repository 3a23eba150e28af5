namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// 表單存取權限
    /// </summary>
    public enum PrivilegeType
    {
        /// <summary>
        /// 可讀可寫
        /// </summary>
        Write,
        /// <summary>
        /// 唯讀
        /// </summary>
        Read,
        /// <summary>
        /// 沒有存取權限
        /// </summary>
        NoPower,
    }
}
