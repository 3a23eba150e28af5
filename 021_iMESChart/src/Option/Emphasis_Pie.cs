/*
 * Holds the emphasis (highlight) settings of a pie series. Each property carries a Serialization
 * attribute that names its output key, for example Scale to "scale" and ItemStyle to "itemStyle".
 * Scalar members start at an unset marker: null for the nullable Scale and notuse for the two
 * enums. ScaleSize is the exception and starts at 10. The three nested style objects are created
 * eagerly, so callers can set their members without null checks. PieChart owns one instance in its
 * Emphasis property under the "emphasis" key.
 */
using System.ComponentModel;
namespace iMESChart.Option
{
    /// <summary>
    /// 高亮状态的扇区和标签样式。
    /// </summary>
    public class Emphasis_Pie : ISerialization
    {
        /// <summary>
        /// Backing field for Scale, where null means never set and matches DefaultValue(null), kept
        /// apart from an explicit false.
        /// </summary>
        private bool? _scale = null;
        /// <summary>
        /// 是否开启高亮后扇区的放大效果
        /// </summary>
        [Description("是否开启高亮后扇区的放大效果")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "scale")]
        public bool? Scale { get { return _scale; } set { _scale = value; } }

        /// <summary>
        /// 高亮后扇区的放大尺寸
        /// </summary>
        [Description("高亮后扇区的放大尺寸")]
        [DefaultValue(10)]
        [Serialization(true, SerializationType.isNumber_Positive, "scaleSize")]
        public int ScaleSize { get; set; } = 10;
        /// <summary>
        /// 在高亮图形时，是否淡出其它数据的图形已达到聚焦的效果
        /// </summary>
        [Description("在高亮图形时，是否淡出其它数据的图形已达到聚焦的效果")]
        [DefaultValue(EmphasisFocus.notuse)]
        [Serialization(true, SerializationType.isEnum, "focus")]
        public EmphasisFocus Focus { get; set; } = EmphasisFocus.notuse;

        /// <summary>
        /// 在开启focus的时候，可以通过blurScope配置淡出的范围
        /// </summary>
        [Description("在开启focus的时候，可以通过blurScope配置淡出的范围")]
        [DefaultValue(EmphasisBlurScope.notuse)]
        [Serialization(true, SerializationType.isEnum, "blurScope")]
        public EmphasisBlurScope BlurScope { get; set; } = EmphasisBlurScope.notuse;

        /// <summary>
        /// 文本标签
        /// </summary>
        [Description("文本标签")]
        [Serialization(true, SerializationType.isStructuredObject, "label")]
        public TextStyle_Ext Label { get; set; } = new TextStyle_Ext();

        /// <summary>
        /// 标签的视觉引导线配置
        /// </summary>
        [Description("标签的视觉引导线配置")]
        [Serialization(true, SerializationType.isStructuredObject, "labelLine")]
        public LabelLine LabelLine { get; set; } = new LabelLine();
        /// <summary>
        /// 样式
        /// </summary>
        [Description("样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle { get; set; } = new ItemStyle();
    }
}
