/*
 * Describes how a line is drawn (color, width, dash pattern, caps, joins, shadow and opacity) as a
 * serializable option object that SplitLine nests under "lineStyle". Every property has a
 * Serialization attribute giving its output key and a value kind such as color_argb, isEnum or
 * isNumber_0To1. Unset properties hold a marker equal to their DefaultValue attribute: null,
 * int.MinValue or the notuse enum member. Because of that match, a WinForms property grid shows
 * untouched properties as default and can reset them.
 */
using iMESChart.Logic;
using System;
using System.ComponentModel;
using System.Drawing;

namespace iMESChart.Option
{
    public class LineStyle : ISerialization
    {
        [Description("线的颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "color")]
        public Color? Color { get; set; } = null;

        [Description("线宽")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "width")]
        public int Width { get; set; } = int.MinValue;

        [Description("线的类型")]
        [DefaultValue(BorderType.notuse)]
        [Serialization(true, SerializationType.isEnum, "type")]
        public BorderType Type { get; set; } = BorderType.notuse;

        /// <summary>
        /// Unlike Width and MiterLimit, DashOffset is tagged isNumber rather than
        /// isNumber_Positive, so it is not marked as positive-only.
        /// </summary>
        [Description("用于设置虚线的偏移量，可搭配 type 指定 dash array 实现灵活的虚线效果")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "dashOffset")]
        public int DashOffset { get; set; } = int.MinValue;

        [Description("用于指定线段末端的绘制方式")]
        [DefaultValue(iMESChart.Option.Cap.notuse)]
        [Serialization(true, SerializationType.isEnum, "cap")]
        public Cap Cap { get; set; } = Cap.notuse;

        [Description("用于设置2个长度不为0的相连部分（线段，圆弧，曲线）如何连接在一起的属性（长度为0的变形部分，其指定的末端和控制点在同一位置，会被忽略）")]
        [DefaultValue(iMESChart.Option.Join.notuse)]
        [Serialization(true, SerializationType.isEnum, "join")]
        public Join Join { get; set; } = Join.notuse;

        [Description("用于设置斜接面限制比例。只有当 join 为 miter 时， miterLimit 才有效")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "miterLimit")]
        public int MiterLimit { get; set; } = int.MinValue;

        /// <summary>
        /// ShadowBlur and Opacity are doubles initialised from int.MinValue, which converts
        /// implicitly to -2147483648.0 and matches their (double)int.MinValue defaults.
        /// </summary>
        [Description("图形阴影的模糊大小。该属性配合 shadowColor,shadowOffsetX, shadowOffsetY 一起设置图形的阴影效果")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowBlur")]
        public double ShadowBlur { get; set; } = int.MinValue;

        [Description("阴影颜色。支持的格式同color")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "shadowColor")]
        public Color? ShadowColor { get; set; } = null;

        [Description("阴影水平方向上的偏移距离")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetX")]
        public int ShadowOffsetX { get; set; } = int.MinValue;

        [Description("阴影垂直方向上的偏移距离")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetY")]
        public int ShadowOffsetY { get; set; } = int.MinValue;

        /// <summary>
        /// Opacity is the only property here tagged with the bounded isNumber_0To1 kind, and its
        /// int.MinValue start lies outside that 0 to 1 range.
        /// </summary>
        [Description("图形透明度。支持从 0 到 1 的数字，为 0 时不绘制该图形")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_0To1, "opacity")]
        public double Opacity { get; set; } = int.MinValue;
    }
}
