namespace iMESChart.Option
{
    /// <summary>
    /// 南丁格尔玫瑰图类型
    /// </summary>
    public enum RoseType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 扇区圆心角展现数据的百分比，半径展现数据的大小。
        /// </summary>
        radius,
        /// <summary>
        /// 所有扇区圆心角相同，只通过半径展现数据大小。
        /// </summary>
        area
    }
}
