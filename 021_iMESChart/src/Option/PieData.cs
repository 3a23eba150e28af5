using System.ComponentModel;
namespace iMESChart.Option
{
    /// <summary>
    /// 饼图的数据内容。
    /// </summary>
    public class PieData: ISerialization, ChartData
    {
        /// <summary>
        /// 数据项名称
        /// </summary>
        [Description("数据项名称")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";

        /// <summary>
        /// 数据值
        /// </summary>
        [Description("数据值")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "value")]
        public string Value { get; set; } = "";

        /// <summary>
        /// 图形样式
        /// </summary>
        [Description("图形样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle { get; set; } = new ItemStyle();

        /// <summary>
        /// 自定义Serializable,没有指定的话采用本身序列化
        /// </summary>
        public iMESChart.Custom.CustomeSerialization CustomeSerialization { get; set; } = null;
    }
}
