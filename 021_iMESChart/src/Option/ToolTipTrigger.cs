namespace iMESChart.Option
{
    /// <summary>
    /// 提示框触发类型
    /// </summary>
    public enum ToolTipTrigger
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 数据项图形触发，主要在散点图，饼图等无类目轴的图表中使用。
        /// </summary>
        item,
        /// <summary>
        /// 坐标轴触发，主要在柱状图，折线图等会使用类目轴的图表中使用。
        /// </summary>
        axis,
        /// <summary>
        /// 什么都不触发
        /// </summary>
        none
    }
}
