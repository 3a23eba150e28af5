namespace velvaNex.Base.ProjectBase
{
    public enum GeneratorSQLStringType
    {
        /// <summary>
        /// 新增記錄
        /// </summary>
        Insert,
        /// <summary>
        /// 更新記錄
        /// </summary>
        Update,
        /// <summary>
        /// 刪除記錄
        /// </summary>
        Delete,
        /// <summary>
        /// Query appears after Insert, Update and Delete, so adding a member before it would change
        /// its number.
        /// </summary>
        Query,
    }
}
