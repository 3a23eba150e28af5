namespace iMESChart.Option
{
    /// <summary>
    /// 文本标签水平对齐
    /// </summary>
    public enum TextAlign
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
        /// 左对齐
        /// </summary>
        left,
        /// <summary>
        /// 右对齐
        /// </summary>
        right,
        /// <summary>
        /// 居中对齐
        /// </summary>
        center
    }
}
