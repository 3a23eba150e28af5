namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// Database連線模式分組
    /// </summary>
    public enum ConnMode
    {
        /// <summary>
        /// 交易模式對應的 Database Line 模式，對應 Config 檔案內的 [G1] 設定
        /// </summary>
        TransactionLine,

        /// <summary>
        /// 報表模式對應的 Database Line 模式，對應 Config 檔案內的 [G2] 設定
        /// </summary>
        ReportLine,

        /// <summary>
        /// 表單模式對應的 Database Line 模式，對應 Config 檔案內的 [G3] 設定
        /// </summary>
        ESOPLine,
    }
}
