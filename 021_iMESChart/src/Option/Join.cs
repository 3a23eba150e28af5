namespace iMESChart.Option
{
    /// <summary>
    /// 系列连接点样式
    /// </summary>
    public enum Join
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 斜角连接点
        /// </summary>
        bevel,
        /// <summary>
        /// 圆角连接点
        /// </summary>
        round,
        /// <summary>
        /// 尖角连接点
        /// </summary>
        miter
    }
}
