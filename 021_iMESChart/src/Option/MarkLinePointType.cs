namespace iMESChart.Option
{
    /// <summary>
    /// 线条的特殊类型
    /// </summary>
    public enum MarkLinePointType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 最小值
        /// </summary>
        min,
        /// <summary>
        /// 最大值
        /// </summary>
        max,
        /// <summary>
        /// 平均值
        /// </summary>
        average,
        /// <summary>
        /// 中位数
        /// </summary>
        median,
    }
}
