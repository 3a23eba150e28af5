namespace iMESChart.Option
{
    /// <summary>
    /// 线结束端点样式
    /// </summary>
    public enum Cap
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 平直的结束端点
        /// </summary>
        butt,
        /// <summary>
        /// 圆形线帽
        /// </summary>
        round,
        /// <summary>
        /// 方形线帽
        /// </summary>
        square
    }
}
