namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// 時間模式：日期/時間/日期時間
    /// </summary>
    public enum TimeMode
    {
        /// <summary>
        /// 只顯示年
        /// </summary>
        OnlyYear,
        /// <summary>
        /// 只顯示月
        /// </summary>
        OnlyMonth,
        /// <summary>
        /// 只顯示日
        /// </summary>
        OnlyDay,
        /// <summary>
        /// 只顯示時
        /// </summary>
        OnlyHour,
        /// <summary>
        /// 只顯示分
        /// </summary>
        OnlyMinute,
        /// <summary>
        /// 只顯示秒
        /// </summary>
        OnlySecond,
        /// <summary>
        /// 短日期
        /// </summary>
        ShortData,
        /// <summary>
        /// 短時間
        /// </summary>
        ShortTime,
        /// <summary>
        /// 短日期短時間
        /// </summary>
        ShortDataTime,
        /// <summary>
        /// 長日期
        /// </summary>
        LongData,
        /// <summary>
        /// 長時間
        /// </summary>
        LongTime,
        /// <summary>
        /// 長日期長時間
        /// </summary>
        LongDataTime,
    }
}
