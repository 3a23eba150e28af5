namespace iMESChart.Option
{
    /// <summary>
    /// 区域缩放控制器类型
    /// </summary>
    public enum DataZoomType
    {
        /// <summary>
        /// 不设置，文档描述中属性的默认值
        /// </summary>
        notuse,

        /// <summary>
        /// 内置型数据区域缩放组件
        /// </summary>
        inside,
        /// <summary>
        /// 滑动条型数据区域缩放组件
        /// </summary>
        slider,
    }
}
