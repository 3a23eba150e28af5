using System.Collections.Generic;

namespace iMESChart
{
    /// <summary>
    /// 图表的基本属性接口
    /// </summary>
    public interface IChart
    {
        /// <summary>
        /// 图表的类型
        /// </summary>
        ChartType ChartType { get; }
        /// <summary>
        /// 图标的名称
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// 额外设置
        /// </summary>
        /// <remarks>参数含义和可选值见：echarts SSL配置参数 - 系列列表 - 系列类型 - 具体的特性参数，文档没提到的参数或不符合的参数，请通过该参数设置</remarks>
        Dictionary<string, string> Additional { get; set; }

    }
}
