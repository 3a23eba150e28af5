/*
 * Extends TextStyle_Ext with the pie label's show flag, position and rotation, each tagged with
 * its output key. Rotate uses the angle_90 serialization type and starts at int.MinValue, like the
 * other unset numbers here.
 */
using System.ComponentModel;
namespace iMESChart.Option
{
    /// <summary>
    /// 图形上的文本标签。
    /// </summary>
    public class Label_Pie : TextStyle_Ext
    {
        /// <summary>
        /// Null means Show was never set, while true and false are both explicit choices.
        /// </summary>
        private bool? _show = null;
        /// <summary>
        /// 是否显示标签
        /// </summary>
        [Description("是否显示标签")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show { get { return _show; } set { _show = value; } }

        /// <summary>
        /// 标签的位置
        /// </summary>
        [Description("标签的位置")]
        [DefaultValue(LabelPosition.notuse)]
        [Serialization(true, SerializationType.isEnum, "position")]
        public LabelPosition Position { get; set; } = LabelPosition.notuse;
        /// <summary>
        /// 标签旋转
        /// </summary>
        [Description("标签旋转")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.angle_90, "rotate")]
        public double Rotate { get; set; } = int.MinValue;
    }
}
