namespace iMESChart.Option
{
    /// <summary>
    /// 表格垂直方位的对其方式
    /// </summary>
    public enum TopType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 上对齐
        /// </summary>
        top,
        /// <summary>
        /// 中间对齐
        /// </summary>
        middle,
        /// <summary>
        /// 下对齐
        /// </summary>
        bottom
    }
}
