namespace iMESChart.Option
{
    /// <summary>
    /// 高亮的非相关图形伴随这种类型高亮
    /// </summary>
    public enum EmphasisBlurScope
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 坐标系类型，例如grid
        /// </summary>
        coordinateSystem,
        /// <summary>
        /// series类型
        /// </summary>
        series,
        /// <summary>
        /// 全局类型
        /// </summary>
        @global,
    }
}
