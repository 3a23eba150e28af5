namespace iMESChart.Option
{
    /// <summary>
    /// 边框样式
    /// </summary>
    public enum BorderType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 实线
        /// </summary>
        solid,
        /// <summary>
        /// 虚线
        /// </summary>
        dashed,
        /// <summary>
        /// 点线
        /// </summary>
        dotted
    }
}
