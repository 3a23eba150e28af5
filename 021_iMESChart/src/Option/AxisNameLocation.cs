namespace iMESChart.Option
{
    /// <summary>
    /// 坐标轴名字的位置
    /// </summary>
    public enum AxisNameLocation
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 名字显示在坐标轴起点
        /// </summary>
        start,
        /// <summary>
        /// 名字显示在坐标轴中间
        /// </summary>
        middle,
        /// <summary>
        /// 名字显示在坐标轴中间
        /// </summary>
        center,
        /// <summary>
        /// 名字显示在坐标轴终点
        /// </summary>
        end
    }
}
