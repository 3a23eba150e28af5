namespace velvaNex.Base.ProjectBase
{
    using System.Windows.Forms.Design;

    /// <summary>
    /// 表單操作的狀態： 查詢、新增、修改、刪除
    /// </summary>
    public enum FormOperationStatus
    {
        /// <summary>
        /// 查詢狀態
        /// </summary>
        Query,
        /// <summary>
        /// 新增資料狀態
        /// </summary>
        Insert,
        /// <summary>
        /// 更新資料狀態
        /// </summary>
        Update,
        /// <summary>
        /// 刪除資料狀態
        /// </summary>
        Delete,
    }
}
