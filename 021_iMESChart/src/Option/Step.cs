namespace iMESChart.Option
{
    /// <summary>
    /// 是否是阶梯线图
    /// </summary>
    public enum Step
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 前垂直型的阶梯线
        /// </summary>
        start,
        /// <summary>
        /// 中间垂直型的阶梯线
        /// </summary>
        middle,
        /// <summary>
        /// 后垂直型的阶梯线
        /// </summary>
        end
    }
}
