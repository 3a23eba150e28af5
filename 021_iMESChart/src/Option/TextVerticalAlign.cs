namespace iMESChart.Option
{
    /// <summary>
    /// 文本标签垂直对齐方式
    /// </summary>
    public enum TextVerticalAlign
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 自动选择
        /// </summary>
        auto,
        /// <summary>
        /// 顶对齐
        /// </summary>
        top,
        /// <summary>
        /// 底对齐
        /// </summary>
        bottom,
        /// <summary>
        /// 居中对齐
        /// </summary>
        middle
    }
}
