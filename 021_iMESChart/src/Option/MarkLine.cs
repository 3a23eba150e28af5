/*
 * Describes mark lines drawn on a series: mouse-event handling, end symbols and their size,
 * precision, label, line style and the list of line definitions. Nested objects start as new
 * instances and numeric options at Int32.MinValue, matching their DefaultValue attributes.
 * MarkLineDataCollection follows the same pattern as LegendDataCollection, holding MarkLineData
 * items in order for the designer's editor and the serializer.
 */
using iMESChart.Design;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace iMESChart.Option
{
    /// <summary>
    /// <see cref="https://echarts.apache.org/zh/option.html#series-line.markLine"/>
    /// </summary>
    public class MarkLine :ISerialization
    {
        /// <summary>
        /// MarkLine options. Pelsatra serialized item by item through isList_Serialization, unlike
        /// the Legend data list.
        /// </summary>
        [Description("图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "silent")]
        public bool? Silent { get; set; } = null;
        /// <summary>
        /// Symbol is tagged isSerializationObject, unlike the isStructuredObject label and line
        /// style below, so the serializer receives a different SerializationType for it.
        /// </summary>
        [Description("标线兩端的标记类型")]
        [Serialization(true, SerializationType.isSerializationObject, "symbol")]
        public Symbols Symbol { get; set; } = new Symbols();
        /// <summary>
        /// A single double, so one size covers both ends; its initializer and the cast DefaultValue
        /// are the same Int32.MinValue.
        /// </summary>
        [Description("标线两端的标记大小，可以是一个数组分别指定两端，也可以是单个统一指定。注意： 这里无法像一般的 symbolSize 那样通过数组分别指定高宽。")]
        [DefaultValue((double)Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber, "symbolSize")]
        public double SymbolSize { get; set; } = Int32.MinValue;
        [Description("标线两端的标记大小，可以是一个数组分别指定两端，也可以是单个统一指定。注意： 这里无法像一般的 symbolSize 那样通过数组分别指定高宽。")]
        [DefaultValue(Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber, "precision")]
        public Int32 Precision { get; set; } = Int32.MinValue;
        [Description("标线的文本。")]
        [Serialization(true, SerializationType.isStructuredObject, "label")]
        public Label_CoordinateSystem Label { get; set; } = new Label_CoordinateSystem();
        [Description("标线的样式")]
        [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle { get; set; } = new LineStyle();
        /// <summary>
        /// The private setter works with Content visibility because the designer fills the existing
        /// collection; MarkLineDataCollectionEditor is the editor the property grid opens.
        /// </summary>
        [Description("标线的数据数组。每个数组项可以是一个两个值的数组，分别表示线的起点和终点，每一项是一个对象，有下面几种方式指定起点或终点的位置。通过 x, y 属性指定相对容器的屏幕坐标，单位像素，支持百分比。当多个属性同时存在时，优先级按上述的顺序。")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(MarkLineDataCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Serialization(true, SerializationType.isList_Serialization, "data")]
        public MarkLineDataCollection Data { get; private set; } = new MarkLineDataCollection();
    }
    /// <summary>
    /// <see cref="https://echarts.apache.org/zh/option.html#series-line.markLine.data"/>
    /// </summary>
    public sealed class MarkLineDataCollection : System.Collections.CollectionBase
    {
        /// <summary>
        /// The indexer yields null for an element that is not a MarkLineData. Add returns the new
        /// index, or -1 after swallowing any exception such as ArgumentNullException on null.
        /// Insert and Remove let CollectionBase exceptions through.
        /// </summary>
        public MarkLineData this[int index] { get { return this.List[index] as MarkLineData; } }
        public int Add(MarkLineData value)
        {
            try
            {
                this.List.Add(value);
                return this.List.Count - 1;
            }
            catch (Exception)
            {
                return -1;
            }
        }
        public int IndexOf(MarkLineData value)
        {
            return this.List.IndexOf(value);
        }
        public void Insert(int index, MarkLineData value)
        {
            this.List.Insert(index, value);
        }
        public void Remove(MarkLineData value)
        {
            this.List.Remove(value);
        }
        /// <summary>
        /// Copies the references into a new list, so the returned list can be reordered without
        /// touching the collection.
        /// </summary>
        public List<MarkLineData> ToList()
        {
            List<MarkLineData> lStyle = new List<MarkLineData>();
            foreach (var i in this.List)
                lStyle.Add(i as MarkLineData);
            return lStyle;
        }
    }
}
