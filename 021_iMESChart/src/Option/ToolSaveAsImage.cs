/*
 * Holds the settings of the toolbox's save-as-image tool: background colors, file name, image
 * format, visibility and title. Each public property carries a Description for the property grid,
 * a DefaultValue matching its initial value, and a SerializationAttribute naming the output key
 * and value kind. Colors and visibility are nullable, so null is their initial and
 * designer-default state.
 */
using System;
using System.ComponentModel;
using System.Drawing;

namespace iMESChart.Option
{
    public class ToolSaveAsImage : ISerialization
    {
        /// <summary>
        /// A null start equals DefaultValue(null), so an untouched color counts as default and is
        /// not written to designer code.
        /// </summary>
        private Color? _BackgroundColor = null;
        /// <summary>
        /// 保存的图片背景色，默认使用 backgroundColor，如果backgroundColor不存在的话会取白色。
        /// </summary>
		[Description("保存的图片背景色，默认使用 backgroundColor，如果backgroundColor不存在的话会取白色。")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.color_argb, "backgroundColor")]
        public Color? BackgroundColor
        {
            get { return _BackgroundColor; }
            set { _BackgroundColor = value; }
        }

        /// <summary>
        /// Same null-default pattern as the background color and the same color_argb tag.
        /// </summary>
        private Color? _ConnectedBackgroundColor = null;
        /// <summary>
        /// 如果图表使用了 echarts.connect 对多个图表进行联动，则在导出图片时会导出这些联动的图表。该配置项决定了图表与图表之间间隙处的填充色。
        /// </summary>
		[Description("如果图表使用了 echarts.connect 对多个图表进行联动，则在导出图片时会导出这些联动的图表。该配置项决定了图表与图表之间间隙处的填充色。")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.color_argb, "connectedBackgroundColor")]
        public Color? ConnectedBackgroundColor
        {
            get { return _ConnectedBackgroundColor; }
            set { _ConnectedBackgroundColor = value; }
        }

        /// <summary>
        /// 保存的文件名称，默认使用 <see cref="Title"/>.text 作为名称。
        /// </summary>
		[Description("保存的文件名称，默认使用 title.text 作为名称。")]
        [System.ComponentModel.DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";
        /// <summary>
        /// 保存的图片格式。
        /// </summary>
		[Description("保存的图片格式。")]
        [System.ComponentModel.DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "type")]
        public string Type { get; set; } = "";

        /// <summary>
        /// Nullable so the unset state, null, stays distinct from an explicit false.
        /// </summary>
        private bool? _Show = null;
        /// <summary>
        /// 是否显示该工具。
        /// </summary>
		[Description("是否显示该工具。")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get { return _Show; }
            set { _Show = value; }
        }
       

        /// <summary>
        /// The only property here with an empty Description, so the property grid shows no help
        /// text for it; its key is "title".
        /// </summary>
        [Description("")]
        [System.ComponentModel.DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "title")]
        public string Title { get; set; } = "";

    }
}
