namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// Values are fixed explicitly because they may be stored or compared as integers.
    /// </summary>
    public enum FTPStatus
    {
        /// <summary>
        /// 執行中
        /// </summary>
        UpLoad = 0,
        /// <summary>
        /// 執行中
        /// </summary>
        DownLoad = 1,
        /// <summary>
        /// 執行中
        /// </summary>
        Delete = 2,
        /// <summary>
        /// 表單正常控制項狀態
        /// </summary>
        Normal = 3,
        /// <summary>
        /// 表單初始化狀態
        /// </summary>
        Form_OnLoad = 4,

    }
}
