/*
 * One legend entry: the series name it stands for plus its own marker, line and text styles, each
 * serialized under its key. The style objects start as new instances, so a fresh entry never holds
 * null styles.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace iMESChart.Option
{
    public class LegendData :ISerialization
    {
        [Description("图例项的名称，应等于某系列的name值（如果是饼图，也可以是饼图单个数据的 name）")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public String Name { get; set; } = "";
        [Description("图例项的图形样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle { get; set; } = new ItemStyle();
        [Description("图例项图形中线的样式，用于诸如折线图图例横线的样式设置")]
        [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle { get; set; } = new LineStyle();
        [Description("图例项的文本样式")]
        [Serialization(true, SerializationType.isStructuredObject, "textStyle")]
        public TextStyle_Ext2 TextStyle { get; set; } = new TextStyle_Ext2();
    }
}
