namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// 排序欄位的基本設定
    /// </summary>
    public enum DefaultOrderColumn
    {
        /// <summary>
        /// SID
        /// </summary>
        SID,

        /// <summary>
        /// 流水號
        /// </summary>
        Key,

        /// <summary>
        /// 自定義
        /// </summary>
        Custom,
    }
}
