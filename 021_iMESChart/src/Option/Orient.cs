namespace iMESChart.Option
{
    /// <summary>
    /// 布局方式
    /// </summary>
    public enum Orient
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 横向排列
        /// </summary>
        horizontal,
        /// <summary>
        /// 纵向排列
        /// </summary>
        vertical
    }
}
