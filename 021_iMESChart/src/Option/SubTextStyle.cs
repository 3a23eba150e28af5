/*
 * Adds horizontal and vertical alignment to the inherited TextStyle settings, using the notuse
 * enum members as the unset value. TextStyle_Ext2 declares the same pair on top of TextStyle_Ext.
 */
using iMESChart.Logic;
using System.ComponentModel;
using System.Windows.Forms;

namespace iMESChart.Option
{
    public class SubTextStyle : TextStyle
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
