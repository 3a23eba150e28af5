namespace iMESChart.Option
{
    /// <summary>
    /// 表格水平方位的对其方式
    /// </summary>
    public enum LeftType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 左对齐
        /// </summary>
        left,
        /// <summary>
        /// 居中对齐
        /// </summary>
        center,
        /// <summary>
        /// 右对齐
        /// </summary>
        right
    }
}
