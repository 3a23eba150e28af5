namespace iMESChart.Option
{
    /// <summary>
    /// 标签的位置，比LabelPosition更多的内容
    /// </summary>
    public enum LabelPosition_V2
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// These members carry no doc comments; their names are used as the label position values,
        /// so renaming them changes the emitted position.
        /// </summary>
        top, left, right, bottom, inside,
        insideLeft, insideRight, insideTop, insideBottom,
        insideTopLeft, insideBottomLeft, insideTopRight, insideBottomRight,
        /// <summary>
        /// 折线图、面积图上数据点标签显示在点上方，柱状图、K线图上数据点标签显示在点下方，散点图上数据点标签显示在点右方。
        /// </summary>
        start,

        /// <summary>
        /// 在点上方
        /// </summary>
        middle,
        /// <summary>
        /// 在点下方
        /// </summary>
        end,
    }
}
