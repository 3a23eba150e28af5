namespace iMESChart.Option
{
    /// <summary>
    /// 标签的位置，饼图专用
    /// </summary>
    public enum LabelPosition
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 外部显示
        /// </summary>
        outside,
        /// <summary>
        /// 内部显示
        /// </summary>
        inside,
        /// <summary>
        /// 中间显示
        /// </summary>
        center,
    }
}
