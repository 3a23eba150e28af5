/*
 * Describes one scatter series on a coordinate system and turns it into a key/value dictionary or
 * a JavaScript string. Tagged properties go through Common.Property2Dictionary. Data carries no
 * Serialization attribute, so the "data" entry is built by hand in Structured, either from the
 * ScatterData items or, when there are none, from a table chosen by DataSourceIndex through
 * Common.BigDataJS. Additional entries are merged last and never replace generated keys.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using iMESChart.Design;
using System.Collections.Generic;
using System.Text;

namespace iMESChart.Option
{
    /// <summary>
    /// 散布图类型图表类
    /// </summary>
    public class ScatterChart : ISerialization, IChart, ICoordinateSystem, ICartesian2d
    {
        /// <summary>
        /// 使用數據源MESChart.DataSource的Table Index
        /// </summary>
        [Description("使用數據源MESChart.DataSource的Table Index")]
        [DefaultValue(-1)]
        public int DataSourceIndex { get; set; } = -1;
        /// <summary>
        ///指定当前系列使用的坐标系
        /// </summary>
        [Serialization(true, SerializationType.isEnum, "type")]
        public ChartType ChartType { get; } = ChartType.scatter;

        /// <summary>
        /// 系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列
        /// </summary>
        [Description("系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";

        /// <summary>
        /// 该系列使用的坐标系
        /// </summary>
        [Description("该系列使用的坐标系")]
        [DefaultValue(CoordinateSystem.cartesian2d)]
        [Serialization(true, SerializationType.isEnum, "coordinateSystem")]
        public CoordinateSystem CoordinateSystem { get; set; } = CoordinateSystem.cartesian2d;
        /// <summary>
        /// 使用的 x 轴的 index，在单个图表实例中存在多个 x 轴的时候有用
        /// </summary>
        [Description("使用的 x 轴的 index，在单个图表实例中存在多个 x 轴的时候有用")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "xAxisIndex")]
        public int AxisIndex_X { get; set; } = int.MinValue;
        /// <summary>
        /// 使用的 y 轴的 index，在单个图表实例中存在多个 y轴的时候有用
        /// </summary>
        [Description("使用的 y 轴的 index，在单个图表实例中存在多个 y轴的时候有用")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "yAxisIndex")]
        public int AxisIndex_Y { get; set; } = int.MinValue;
        /// <summary>
        /// 使用的极坐标系的 index，在单个图表实例中存在多个极坐标系的时候有用
        /// </summary>
        [Description("使用的极坐标系的 index，在单个图表实例中存在多个极坐标系的时候有用")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "polarIndex")]
        public int PolarIndex { get; set; } = int.MinValue;
        /// <summary>
        /// 使用的地理坐标系的 index，在单个图表实例中存在多个地理坐标系的时候有用
        /// </summary>
        [Description("使用的地理坐标系的 index，在单个图表实例中存在多个地理坐标系的时候有用")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "geoIndex")]
        public int GeoIndex { get; set; } = int.MinValue;
        /// <summary>
        /// 使用的日历坐标系的 index，在单个图表实例中存在多个日历坐标系的时候有用
        /// </summary>
        [Description("使用的日历坐标系的 index，在单个图表实例中存在多个日历坐标系的时候有用")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "calendarIndex")]
        public int CalendarIndex { get; set; } = int.MinValue;

        /// <summary>
        /// Null keeps LegendHoverLink unset. Unlike PieChart, this series has a setter for it.
        /// </summary>
        private bool? _legendHoverLink = null;
        /// <summary>
        /// [glabal ]是否启用图例 hover 时的联动高亮
        /// </summary>
        [Description("是否启用图例 hover 时的联动高亮")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "legendHoverLink")]
        public bool? LegendHoverLink { get { return _legendHoverLink; } set { _legendHoverLink = value; } }

        /// <summary>
        /// 标记的图形
        /// </summary>
        [Description("标记的图形")]
        [DefaultValue(Symbol.notuse)]
        [Serialization(true, SerializationType.isEnum, "symbol")]
        public Symbol Symbol { get; set; } = Symbol.notuse;
        /// <summary>
        /// Null means no symbol size was given; a value is written through the isSizeF
        /// serialization type.
        /// </summary>
        private SizeF? _symbolSize = null;
        /// <summary>
        /// 标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10
        /// </summary>
        [Description("标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isSizeF, "symbolSize")]
        public SizeF? SymbolSize { get { return _symbolSize; }set { _symbolSize = value; } }

        /// <summary>
        /// 标记的旋转角度（而非弧度）。正值表示逆时针旋转
        ///注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度。
        /// </summary>
        [Description("标记的旋转角度（而非弧度）。正值表示逆时针旋转。注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "symbolRotate")]
        public double SymbolRotate { get; set; } = int.MinValue;
        /// <summary>
        /// 标记相对于原本位置的偏移。
        /// 默认情况下，标记会居中置放在数据对应的位置，但是如果 symbol 是自定义的矢量路径或者图片，就有可能不希望 symbol 居中。
        /// 这时候可以使用该配置项配置 symbol 相对于原本居中的偏移，可以是绝对的像素值，也可以是相对的百分比
        ///  EX(100.2,-.5)
        /// </summary>
        [Description("标记相对于原本位置的偏移。默认情况下，标记会居中置放在数据对应的位置，但是如果 symbol 是自定义的矢量路径或者图片，就有可能不希望 symbol 居中。这时候可以使用该配置项配置 symbol 相对于原本居中的偏移，可以是绝对的像素值，也可以是相对的百分比")]
        [Serialization(true, SerializationType.isPoint, "symbolOffset")]
        public Point SymbolOffset { get; set; } = Point.Empty;

        /// <summary>
        /// Null keeps the Large optimisation flag unset, separate from an explicit false.
        /// </summary>
        private bool? _large = null;
        /// <summary>
        /// 是否开启大数据量优化，在数据图形特别多而出现卡顿时候可以开启
        /// </summary>
        [Description("是否开启大数据量优化，在数据图形特别多而出现卡顿时候可以开启。开启后配合 largeThreshold 在数据量大于指定阈值的时候对绘制进行优化。缺点：优化后不能自定义设置单个数据项的样式。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "large")]
        public bool? Large { get { return _large; } set { _large = value; } }

        /// <summary>
        /// 图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等
        /// </summary>
        [Description("图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等")]
        [Serialization(true, SerializationType.isStructuredObject, "label")]
        public Label_CoordinateSystem Label { get; set; } = new Label_CoordinateSystem();
        /// <summary>
        /// 标签的视觉引导线配置
        /// </summary>
        [Description("标签的视觉引导线配置")]
        [Serialization(true, SerializationType.isStructuredObject, "labelLine")]
        public LabelLine_Ext LabelLine { get; set; } = new LabelLine_Ext();
        /// <summary>
        /// 图形样式
        /// </summary>
        [Description("图形样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle { get; set; } = new ItemStyle();
        /// <summary>
        /// 系列中的数据内容数组。数组项可以为单个数值，
        /// </summary>
        [Description("系列中的数据内容数组。数组项通常为具体的数据项")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(ScatterDataCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public ScatterDataCollection Data { get; private set; } = new ScatterDataCollection();

        /// <summary>
        /// 图表标线。
        /// </summary>
        [Description("图表标线。")]
        [Serialization(true, SerializationType.isStructuredObject, "markLine")]
        public MarkLine MarkLine { get; set; } = new MarkLine();

        /// <summary>
        /// 所有图形的 zlevel 值。
        /// </summary>
        [Description("所有图形的 zlevel 值。")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "zlevel")]
        public int Zlevel { get; set; } = int.MinValue;

        /// <summary>
        /// Null keeps Silent unset, separate from an explicit false.
        /// </summary>
        private bool? _silent = null;
        /// <summary>
        /// [line]图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。
        /// </summary>
        [Description("图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "silent")]
        public bool? Silent { get { return _silent; } set { _silent = value; } }
        /// <summary>
        /// 额外属性key:echart option series key,value:javascript string
        /// </summary>
        [Description("额外属性key:echart option series key,value:javascript string")]
        public Dictionary<string, string> Additional { get; set; } = new Dictionary<string, string>();
        /// <summary>
        /// 建构式
        /// </summary>
        public ScatterChart()
        { }

        /// <summary>
        /// 虛擬方法
        /// </summary>
        /// <param name="setting"></param>
        /// <returns></returns>
        public override string Serialization(Dictionary<string, object> setting)
        {
            // Filled through the ref argument by Dictionary2JavaScriptString.
            string result = "";
            // Converts the result of Structured, so the data and Additional rules below also apply
            // to the string output.
            Common.Dictionary2JavaScriptString(this.Structured(setting), ref result, true);
            return result;
        }

        /// <summary>
        /// 虛擬方法
        /// </summary>
        /// <param name="setting"></param>
        /// <returns></returns>
        public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
        {
            // Collects every tagged property. "data" is not among them, because Data has no
            // Serialization attribute.
            Dictionary<string, object> dic = Common.Property2Dictionary(this.Properties, this, setting);
            // Explicit points take priority. DataSourceIndex is used only when Data is empty.
            if (this.Data.Count > 0)
            {
                StringBuilder sb = new StringBuilder();
                // Builds the array text by hand from each item's own serialization.
                sb.Append("[");
                foreach (ScatterData item in this.Data)
                {
                    // Each item is serialized with a null setting and followed by a comma.
                    sb.Append(item.Serialization(null) + ",");
                }
                // TrimEnd drops the trailing comma before the closing bracket. For example, items
                // "A" and "B" give "[A,B," and then "[A,B]".
                dic["data"] = sb.ToString().TrimEnd(',') + "]"; sb.Clear();
            }
            else if (this.DataSourceIndex >= 0)
            {
                // With no explicit points and a non-negative index, the data text comes from
                // Common.BigDataJS, which is given the setting, the table index and ChartType.
                // With the default index of -1 no "data" key is produced.
                dic["data"] = Common.BigDataJS(setting,this.DataSourceIndex,this.ChartType);
            }
            if (this.Additional != null)
            {
                // Extra raw entries are merged after the generated ones.
                foreach (var key in this.Additional.Keys)
                {
                    // An existing key is never replaced. An Additional "data" entry therefore
                    // takes effect only when neither branch above wrote one.
                    if (dic.ContainsKey(key) == false)
                        dic[key] = this.Additional[key];
                }
            }
            // Returns the series entries, ready for Serialization or for an enclosing option to
            // merge.
            return dic;
        }
    }
}
