namespace iMESChart.Option
{
    /// <summary>
    /// 坐标轴指示器指示哪个坐标轴
    /// </summary>
    public enum AxisPointerAxis
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,
        /// <summary>
        /// 自动选取，优选类目轴
        /// </summary>
        auto,
        /// <summary>
        /// X轴
        /// </summary>
        x,
        /// <summary>
        /// Y轴
        /// </summary>
        y,
        /// <summary>
        /// 径向轴
        /// </summary>
        radius,
        /// <summary>
        /// 角轴
        /// </summary>
        angle
    }
}
