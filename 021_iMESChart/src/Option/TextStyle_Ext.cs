/*
 * Extends TextStyle with the box drawn behind the text: background and border colors, border
 * width, dash offset, corner radius and a background shadow. These box shadow keys (shadowColor,
 * shadowBlur, shadowOffsetX and shadowOffsetY) are separate from the inherited textShadow keys,
 * which shade the glyphs themselves. Each unset value is a marker equal to its DefaultValue
 * attribute.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using iMESChart.Logic;

namespace iMESChart.Option
{
    public class TextStyle_Ext : TextStyle
    {
        [Description("文字块背景色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "backgroundColor")]
        public Color? BackgroundColor { get; set; } = null;

        [Description("文字块边框颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "borderColor")]
        public Color? BorderColor { get; set; } = null;

        [Description("文字块边框宽度")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderWidth")]
        public double BorderWidth { get; set; } = int.MinValue;

        [Description("文字块边框描边类型")]
        [DefaultValue(iMESChart.Option.BorderType.notuse)]
        [Serialization(true, SerializationType.isEnum, "borderType")]
        public BorderType BorderType { get; set; } = BorderType.notuse;

        /// <summary>
        /// BorderDashOffset and BorderRadius are ints, while BorderWidth and the shadow values are
        /// doubles, so only the latter can take fractional values.
        /// </summary>
        [Description("用于设置虚线的偏移量，可搭配 borderType 指定 dash array 实现灵活的虚线效果")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderDashOffset")]
        public int BorderDashOffset { get; set; } = int.MinValue;

        [Description("文字块的圆角")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderRadius")]
        public int BorderRadius { get; set; } = int.MinValue;

        [Description("文字块的背景阴影颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "shadowColor")]
        public Color? ShadowColor { get; set; } = null;

        [Description("文字块的背景阴影长度")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "shadowBlur")]
        public double ShadowBlur { get; set; } = int.MinValue;

        /// <summary>
        /// Both shadow offsets are tagged isNumber rather than isNumber_Positive, unlike the other
        /// numeric values in this class, so they are not marked as positive-only.
        /// </summary>
        [Description("文字块的背景阴影 X 偏移")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetX")]
        public double ShadowOffsetX { get; set; } = int.MinValue;

        [Description("文字块的背景阴影 Y 偏移")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetY")]
        public double ShadowOffsetY { get; set; } = int.MinValue;
    }
}
