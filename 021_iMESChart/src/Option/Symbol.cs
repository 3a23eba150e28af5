namespace iMESChart.Option
{
    /// <summary>
    /// 标记类型
    /// </summary>
    public enum Symbol
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 空心圆
        /// </summary>
        emptyCircle,
        /// <summary>
        /// 圆
        /// </summary>
        circle,
        /// <summary>
        /// 矩形
        /// </summary>
        rect,
        /// <summary>
        /// 圆角矩形
        /// </summary>
        roundRect,
        /// <summary>
        /// 三角形
        /// </summary>
        triangle,
        /// <summary>
        /// 菱形
        /// </summary>
        diamond,
        /// <summary>
        /// 锤子样式
        /// </summary>
        pin,
        /// <summary>
        /// 箭头样式
        /// </summary>
        arrow,
        /// <summary>
        /// 无标记
        /// </summary>
        none
    }
}
