namespace iMESChart.Option
{
    /// <summary>
    /// 坐标轴类型类型
    /// </summary>
    public enum AxisType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 数值轴
        /// </summary>
        value,
        /// <summary>
        /// 类目轴
        /// </summary>
        category,
        /// <summary>
        /// 时间轴
        /// </summary>
        time,
        /// <summary>
        /// 对数轴
        /// </summary>
        log
    }
}
