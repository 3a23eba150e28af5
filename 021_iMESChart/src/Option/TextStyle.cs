/*
 * Base set of text appearance options (color, font, line height, text border, text shadow,
 * overflow handling and formatter) that SubTextStyle and TextStyle_Ext build on. Each property is
 * tagged with its output key and value kind. Each starts at a value equal to its DefaultValue
 * attribute: null for colors, a MinValue constant for most numbers and notuse for enums.
 * TextShadowBlur starts at -1.0, and Ellipsis starts at "...", which is a usable text rather than
 * a marker.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using iMESChart.Logic;

namespace iMESChart.Option
{
    public class TextStyle : ISerialization
    {
        [Description("文字的颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "color")]
        public Color? Color { get; set; } = null;

        [Description("文字本身的描边颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "textBorderColor")]
        public Color? TextBorderColor { get; set; } = null;

        /// <summary>
        /// System.Drawing.FontStyle has no notuse member, so the FontStyle named here is the
        /// chart's own enum despite the System.Drawing import.
        /// </summary>
        [Description("文字字体的风格")]
        [DefaultValue(FontStyle.notuse)]
        [Serialization(true, SerializationType.isEnum, "fontStyle")]
        public FontStyle FontStyle { get; set; } = FontStyle.notuse;

        [Description("文字字体的粗细")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "fontWeight")]
        public int FontWeight { get; set; } = int.MinValue;

        [Description("文字的字体大小")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "fontSize")]
        public int FontSize { get; set; } = int.MinValue;

        /// <summary>
        /// LineHeight uses double.MinValue as its marker, unlike the other doubles in this class,
        /// which use int.MinValue. Code that checks for an unset value must compare against the
        /// right constant for each property.
        /// </summary>
        [Description("行高")]
        [DefaultValue(double.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "lineHeight")]
        public double LineHeight { get; set; } = double.MinValue;  // 如果rich.lineHeight属性设置,该属性就不生效。

        [Description("文字本身的描边宽度")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "textBorderWidth")]
        public int TextBorderWidth { get; set; } = int.MinValue;

        [Description("文字本身的描边类型")]
        [DefaultValue(BorderType.notuse)]
        [Serialization(true, SerializationType.isEnum, "textBorderType")]
        public BorderType TextBorderType { get; set; } = BorderType.notuse;

        /// <summary>
        /// TextBorderDashOffset is a double initialised from int.MinValue, which converts to
        /// -2147483648.0 and matches its (double)int.MinValue default.
        /// </summary>
        [Description("用于设置虚线的偏移量，可搭配 textBorderType 指定 dash array 实现灵活的虚线效果")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "textBorderDashOffset")]
        public double TextBorderDashOffset { get; set; } = int.MinValue;

        [Description("文字本身的阴影颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "textShadowColor")]
        public Color? TextShadowColor { get; set; } = null;

        /// <summary>
        /// TextShadowBlur is the one numeric property here whose unset marker is -1.0 rather than a
        /// MinValue constant, so a MinValue check will not detect it as unset.
        /// </summary>
        [Description("文字本身的阴影长度")]
        [DefaultValue(-1.0)]
        [Serialization(true, SerializationType.isNumber_Positive, "textShadowBlur")]
        public double TextShadowBlur { get; set; } = -1.0;

        [Description("文字本身的阴影 X 偏移")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "textShadowOffsetX")]
        public double TextShadowOffsetX { get; set; } = int.MinValue;

        [Description("文字本身的阴影 Y 偏移")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "textShadowOffsetY")]
        public double TextShadowOffsetY { get; set; } = int.MinValue;

        [Description("文字超出宽度是否截断或者换行。配置width时有效")]
        [DefaultValue(iMESChart.Option.Overflow.notuse)]
        [Serialization(true, SerializationType.isEnum, "overflow")]
        public Overflow Overflow { get; set; } = Option.Overflow.notuse;

        [Description("在overflow配置为'truncate'的时候，可以通过该属性配置末尾显示的文本")]
        [DefaultValue("...")]
        [Serialization(true, SerializationType.isString, "ellipsis")]
        public string Ellipsis { get; set; } = "...";

        /// <summary>
        /// Formatter is tagged isString_Func rather than the plain isString used by Ellipsis, in
        /// line with its description allowing either a string template or a callback.
        /// </summary>
        [Description("标签内容格式器，支持字符串模板和回调函数两种形式，字符串模板与回调函数返回的字符串均支持用 \n 换行。{a}：系列名。{b}：数据名。{c}：数据值。{d}：百分比。{@xxx}：数据中名为 'xxx' 的维度的值，如 {@product} 表示名为 'product' 的维度的值。{@[n]}：数据中维度 n 的值，如 {@[3]} 表示维度 3 的值，从 0 开始计数。")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString_Func, "formatter")]
        public string Formatter { get; set; } = "";
    }
}
