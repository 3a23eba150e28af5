namespace iMESChart.Option
{
    /// <summary>
    /// 图例类型
    /// </summary>
    public enum LegendType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 普通图例
        /// </summary>
        plain,
        /// <summary>
        /// 可滚动翻页的图例，分页器由两个滚动按钮和一个当前页和总页数的显示组成。当图例个数较多的时候可以使用。
        /// </summary>
        scroll
    }
}
