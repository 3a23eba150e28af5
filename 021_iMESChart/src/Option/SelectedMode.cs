namespace iMESChart.Option
{
    /// <summary>
    /// 系列选择模式
    /// </summary>
    public enum SelectedMode
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 单选
        /// </summary>
        single,
        /// <summary>
        /// 多选
        /// </summary>
        multiple,
        /// <summary>
        /// 系列
        /// </summary>
        series
    }
}
