namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// 回傳的呼叫模式
    /// </summary>
    public enum ReturnMode
    {
        /// <summary>
        /// 回傳 DataTable
        /// </summary>
        DataTable,

        /// <summary>
        /// 回傳 List
        /// </summary>
        List,

        /// <summary>
        /// 回傳 Json
        /// </summary>
        Json,

        /// <summary>
        /// Asks for a page count instead of data rows.
        /// </summary>
        PageCount,
    }
}
