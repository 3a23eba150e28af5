namespace velvaNex.Base.ProjectBase
{
    using velvaNex.Base.ProjectBase.ProjectConfig;

    /// <summary>
    /// 日曆套件的語系模式
    /// </summary>
    public enum CalendarMode
    {
        /// <summary>
        /// 英文
        /// </summary>
        EN,
        /// <summary>
        /// 繁體中文
        /// </summary>
        TW,
    }
}
