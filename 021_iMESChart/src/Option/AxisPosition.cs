namespace iMESChart.Option
{
    /// <summary>
    /// 坐标轴位置
    /// </summary>
    public enum AxisPosition
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 显示在上测
        /// </summary>
        top,
        /// <summary>
        /// 显示在下侧
        /// </summary>
        bottom,
    }
}
