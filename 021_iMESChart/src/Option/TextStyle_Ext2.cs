/*
 * Adds the same horizontal and vertical alignment pair as SubTextStyle, but on top of
 * TextStyle_Ext, so alignment comes together with the text-block background, border and shadow
 * settings.
 */
using System.ComponentModel;
using System.Windows.Forms;
using iMESChart.Logic;

namespace iMESChart.Option
{
    public class TextStyle_Ext2 : TextStyle_Ext
    {
        [Description("文字水平对齐方式")]
        [DefaultValue(TextAlign.notuse)]
        [Serialization(true, SerializationType.isEnum, "align")]
        public TextAlign Align { get; set; } = TextAlign.notuse; // 如果 rich 中属性有设置，该配置不生效。

        [Description("文字垂直对齐方式")]
        [DefaultValue(TextVerticalAlign.notuse)]
        [Serialization(true, SerializationType.isEnum, "verticalAlign")]
        public TextVerticalAlign VerticalAlign { get; set; } = TextVerticalAlign.notuse;
    }
}
