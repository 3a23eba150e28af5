namespace iMESChart.Option
{
    /// <summary>
    /// 高亮的图形的伴随类型
    /// </summary>
    public enum EmphasisFocus
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 单个属性
        /// </summary>
        none,
        /// <summary>
        /// 单个属性
        /// </summary>
        self,
        /// <summary>
        /// 整个系列的属性性
        /// </summary>
        series
    }
}
