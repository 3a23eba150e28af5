namespace iMESChart.Option
{
    /// <summary>
    /// 文本超出宽度的截断方式
    /// </summary>
    public enum Overflow
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 溢出则显示
        /// </summary>
        none,
        /// <summary>
        /// 溢出直接截断
        /// </summary>
        truncate,
        /// <summary>
        /// 将溢出部分自动换行
        /// </summary>
        @break,
        /// <summary>
        /// 文本超出容器后无间隔的直接换行
        /// </summary>
        breakAll
    }
}
