/*
 * Groups the show flag, the label interval and a nested line style for axis split lines into one
 * serializable option object.
 */
using iMESChart.Logic;
using System.ComponentModel;
using System.Windows.Forms;

namespace iMESChart.Option
{
    public class SplitLine : ISerialization
    {
        [Description("是否显示视觉引导线")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show { get; set; } = null;

        [Description("坐标轴分隔线的显示间隔，在类目轴中有效。默认同 axisLabel.interval 一样")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "interval")]
        public int Interval { get; set; } = int.MinValue;

        /// <summary>
        /// LineStyle starts as a new instance rather than null, so callers can set its members
        /// directly without creating it first.
        /// </summary>
        [Description("线条样式")]
        [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle { get; set; } = new LineStyle();
    }
}
