namespace iMESChart.Option
{
    /// <summary>
    /// 字体样式
    /// </summary>
    public enum FontStyle
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 正常
        /// </summary>
        normal,
        /// <summary>
        /// 斜体
        /// </summary>
        italic,
        /// <summary>
        /// 倾斜
        /// </summary>
        oblique
    }
}
