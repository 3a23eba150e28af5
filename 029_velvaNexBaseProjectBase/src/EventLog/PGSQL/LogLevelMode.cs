namespace velvaNex.Base.ProjectBase.EventLog.PGSQL
{
    /// <summary>
    /// 註記無呼叫來源的訊息的直接代號 
    /// </summary>
    public enum LogLevelMode
    {
        // Int:0
        /// <summary>
        /// 偵錯訊息
        /// </summary>
        Debug,
        // Int:1
        /// <summary>
        /// 功能訊息
        /// </summary>
        Function,
        // Int:2
        /// <summary>
        /// 事件訊息
        /// </summary>
        Event,
        // Int:3
        /// <summary>
        /// 系統訊息
        /// </summary>
        System,
        // Int:4
        /// <summary>
        /// 系統錯誤
        /// </summary>
        Fail,
    }
}
