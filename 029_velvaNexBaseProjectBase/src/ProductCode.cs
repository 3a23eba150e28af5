namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// 材料類型代碼
    /// </summary>
    public enum ProductCode
    {
        /// <summary>
        /// 捲料
        /// </summary>
        Coil,
        /// <summary>
        /// 棒料
        /// </summary>
        Bar,
    }
}
