namespace iMESChart.Option
{
    /// <summary>
    /// 坐标轴指示器类型
    /// </summary>
    public enum AxisPointerType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 直线指示器
        /// </summary>
        line,
        /// <summary>
        /// 阴影指示器
        /// </summary>
        shadow,
        /// <summary>
        /// 无指示器
        /// </summary>
        none,
        /// <summary>
        /// 十字准星
        /// </summary>
        cross,
    }
}
