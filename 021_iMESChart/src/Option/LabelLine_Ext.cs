/*
 * Extends LabelLine with four more guide-line settings, each tagged with the output key and value
 * kind it is written under. Unset values use markers: null for the two nullable flags and
 * int.MinValue for the numbers.
 */
using iMESChart.Logic;
using System.ComponentModel;
using System.Windows.Forms;

namespace iMESChart.Option
{
    public class LabelLine_Ext : LabelLine
    {
        [Description("是否显示在图形上方")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "showAbove")]
        public bool? ShowAbove { get; set; } = null;

        [Description("是否平滑视觉引导线，默认不平滑，可以设置成 true 平滑显示，也可以设置为 0 到 1 的值，表示平滑程度")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "smooth")]
        public bool? Smooth { get; set; } = null;

        [Description("视觉引导项第二段的长度")]
        [Serialization(true, SerializationType.isNumber_Positive, "length2")]
        [DefaultValue((double)int.MinValue)]
        public int Length2 { get; set; } = int.MinValue;

        /// <summary>
        /// MinTurnAngle is a double but is initialised from int.MinValue, which converts implicitly
        /// to -2147483648.0 and matches the (double)int.MinValue in its DefaultValue attribute.
        /// </summary>
        [Description("通过调整第二段线的长度，限制引导线两端之间最小的夹角，以防止过小的夹角导致显示不美观。可以设置为 0 - 180 度")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.angle_180, "minTurnAngle")]
        public double MinTurnAngle { get; set; } = int.MinValue;
    }
}
