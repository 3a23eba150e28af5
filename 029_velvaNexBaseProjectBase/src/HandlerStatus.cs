namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// 執行緒目前的作業狀態
    /// </summary>
    public enum HandlerStatus
    {
        /// <summary>
        /// 運轉中
        /// </summary>
        Handling,
        /// <summary>
        /// 暫停中
        /// </summary>
        Stop,
    }
}
