/*
 * Describes an effect-scatter series as attributed properties and turns it into a JavaScript
 * object literal: Serialization passes the dictionary from Structured to
 * Common.Dictionary2JavaScriptString. Structured starts from the attribute-driven dictionary of
 * Common.Property2Dictionary and then fills the "data" key itself. That value comes either from
 * the item collection, each item serializing itself, or from the table of the chart's data source
 * chosen by DataSourceIndex. EffectScatterDataCollection holds the points, EffectScatterData is
 * one point, and Label_CoordinateSystem is the label block that the line series also uses.
 * Additional entries are merged last and never replace keys already produced.
 */
using iMESChart.Design;
using iMESChart.Option;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;

namespace iMESChart
{
    namespace Option
    {
        /// <summary>
        /// Each property below carries its output key in its Serialization attribute. Most
        /// initializers equal the property's DefaultValue attribute, so a designer property grid
        /// treats untouched values as defaults.
        /// </summary>
        [Serialization(true, SerializationType.isStructuredObject, null, true)]
        [Description("出现特效动画标记来吸引用户的注意力。")]
        [DesignTimeVisible(false)]
        public class EffectScatterChart : ISerialization, IChart, ICoordinateSystem, ICartesian2d
        {
            /// <summary>
            /// Index of a table in the chart-level data source. Structured reads it only when Data
            /// is empty, and any negative value, including the default -1, turns that path off.
            /// </summary>
            [Description("使用數據源MESChart.DataSource的Table Index")]
            [DefaultValue(-1)]
            public int DataSourceIndex { get; set; } = -1;

            /// <summary>
            /// Read-only and fixed, so every instance writes the same series type under the "type"
            /// key.
            /// </summary>
            [Serialization(true, SerializationType.isEnum, "type")]
            public ChartType ChartType => ChartType.effectScatter;

            [Description("系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列")]
            [DefaultValue("")]
            [Serialization(true, SerializationType.isString, "name")]
            public string Name { get; set; } = "";

            [Description("该系列使用的坐标系")]
            [DefaultValue(CoordinateSystem.cartesian2d)]
            [Serialization(true, SerializationType.isEnum, "coordinateSystem")]
            public CoordinateSystem CoordinateSystem { get; set; } = CoordinateSystem.cartesian2d;

            /// <summary>
            /// The int.MinValue initializers of this and the following index properties match their
            /// DefaultValue attributes.
            /// </summary>
            [Description("使用的 x 轴的 index，在单个图表实例中存在多个 x 轴的时候有用")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "xAxisIndex")]
            public int AxisIndex_X { get; set; } = int.MinValue;

            [Description("使用的 y 轴的 index，在单个图表实例中存在多个 y轴的时候有用")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "yAxisIndex")]
            public int AxisIndex_Y { get; set; } = int.MinValue;

            [Description("使用的极坐标系的 index，在单个图表实例中存在多个极坐标系的时候有用")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "polarIndex")]
            public int PolarIndex { get; set; } = int.MinValue;

            [Description("使用的地理坐标系的 index，在单个图表实例中存在多个地理坐标系的时候有用")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "geoIndex")]
            public int GeoIndex { get; set; } = int.MinValue;

            [Description("使用的日历坐标系的 index，在单个图表实例中存在多个日历坐标系的时候有用")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "calendarIndex")]
            public int CalendarIndex { get; set; } = int.MinValue;

            [Description("标记的图形")]
            [DefaultValue(Symbol.notuse)]
            [Serialization(true, SerializationType.isEnum, "symbol")]
            public Symbol Symbol { get; set; } = Symbol.notuse;

            /// <summary>
            /// Nullable, so "not set" (null, matching DefaultValue(null)) stays distinct from any
            /// real size, including a zero size.
            /// </summary>
            [Description("标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isSizeF, "symbolSize")]
            public SizeF? SymbolSize { get; set; } = null;

            /// <summary>
            /// The int.MinValue initializer is converted implicitly to double.
            /// </summary>
            [Description("标记的旋转角度（而非弧度）。正值表示逆时针旋转。注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "symbolRotate")]
            public double SymbolRotate { get; set; } = int.MinValue;

            /// <summary>
            /// Has no DefaultValue attribute; Point.Empty is (0, 0).
            /// </summary>
            [Description("标记相对于原本位置的偏移。默认情况下，标记会居中置放在数据对应的位置，但是如果 symbol 是自定义的矢量路径或者图片，就有可能不希望 symbol 居中。这时候可以使用该配置项配置 symbol 相对于原本居中的偏移，可以是绝对的像素值，也可以是相对的百分比")]
            [Serialization(true, SerializationType.isPoint, "symbolOffset")]
            public Point SymbolOffset { get; set; } = Point.Empty;

            [Description("图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等")]
            [Serialization(true, SerializationType.isStructuredObject, "label")]
            public Label_CoordinateSystem Label { get; set; } = new Label_CoordinateSystem();

            [Description("标签的视觉引导线配置")]
            [Serialization(true, SerializationType.isStructuredObject, "labelLine")]
            public LabelLine_Ext LabelLine { get; set; } = new LabelLine_Ext();

            [Description("图形样式")]
            [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
            public ItemStyle ItemStyle { get; set; } = new ItemStyle();

            [Description("是否启用图例 hover 时的联动高亮")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "legendHoverLink")]
            public bool? LegendHoverLink { get; set; } = null;

            /// <summary>
            /// Carries no Serialization attribute, because Structured writes the "data" key itself.
            /// The setter is private, so callers fill the existing collection instead of replacing
            /// it. Content visibility makes the designer serialize the items, which are edited
            /// through EffectScatterDataCollectionEditor.
            /// </summary>
            [Description("系列中的数据内容数组。数组项通常为具体的数据项")]
            [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
            [Editor(typeof(EffectScatterDataCollectionEditor), typeof(UITypeEditor))]

            public EffectScatterDataCollection Data { get; private set; } = new EffectScatterDataCollection();

            [Description("图表标线。")]
            [Serialization(true, SerializationType.isStructuredObject, "markLine")]
            public MarkLine MarkLine { get; set; } = new MarkLine();

            [Description("图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "silent")]
            public bool? Silent { get; set; } = null;

            [Description("所有图形的 zlevel 值。")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "zlevel")]
            public int Zlevel { get; set; } = int.MinValue;

            /// <summary>
            /// Extra series keys whose values are stored into the dictionary unchanged. Structured
            /// adds a pair only when its key is not already in the generated dictionary.
            /// </summary>
            [Description("额外属性key:echart option series key,value:javascript string")]
            public Dictionary<string, string> Additional { get; set; } = new Dictionary<string, string>();


            /// <summary>
            /// Builds the dictionary through Structured and lets Common.Dictionary2JavaScriptString
            /// write it into s, which starts empty.
            /// </summary>
            public override string Serialization(Dictionary<string, object> setting)
            {
                string s = "";
                Common.Dictionary2JavaScriptString(Structured(setting), ref s, true);
                return s;
            }

            /// <summary>
            /// setting is passed to Property2Dictionary and BigDataJS, but the individual items
            /// always receive null.
            /// </summary>
            public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
            {
                // Attribute-driven values come first; the data and Additional steps below then
                // adjust this dictionary.
                Dictionary<string, object> properties = Common.Property2Dictionary(Properties, this, setting);
                // Explicit items take priority: DataSourceIndex is consulted only when Data is
                // empty. With no items and a negative index, this method sets no "data" key at
                // all.
                if (Data.Count > 0)
                {
                    System.Text.StringBuilder sb = new System.Text.StringBuilder();
                    sb.Append("[");
                    // Each item serializes itself and is followed by a comma. Example: items
                    // rendering as a and b build "[a,b,"; TrimEnd drops the final comma and the
                    // appended "]" gives "[a,b]".
                    foreach (EffectScatterData data in Data)
                    {
                        sb.Append(data.Serialization(null) + ",");
                    }
                    properties["data"] = sb.ToString().TrimEnd(',') + "]";
                    sb.Clear();
                }
                else if (DataSourceIndex >= 0)
                { properties["data"] = Common.BigDataJS(setting, DataSourceIndex, this.ChartType); }

                // A null Additional is skipped. For any key already present, the generated value
                // wins, so Additional can add keys but not override them.
                if (Additional != null)
                {
                    foreach (string key in Additional.Keys)
                    {
                        if (!properties.ContainsKey(key))
                            properties[key] = Additional[key];
                    }
                }
                return properties;
            }
        }

        /// <summary>
        /// Typed wrapper over CollectionBase. The indexer casts with as, so an element that is not
        /// an EffectScatterData reads as null instead of throwing.
        /// </summary>
        public sealed class EffectScatterDataCollection : CollectionBase
        {
            public EffectScatterData this[int index]
            {
                get
                { return this.List[index] as EffectScatterData; }
            }
            /// <summary>
            /// Returns the new item's position, which is Count - 1 after the append, or -1 when the
            /// underlying list throws; the exception itself is discarded.
            /// </summary>
            public int Add(EffectScatterData value)
            {
                try
                {
                    this.List.Add(value);
                    return List.Count - 1;
                }
                catch (Exception)
                { return -1; }
            }

            public int IndexOf(EffectScatterData value)
            {
                return List.IndexOf(value);
            }

            /// <summary>
            /// Goes through List rather than InnerList, so CollectionBase's validation and change
            /// hooks run; an index outside 0..Count throws.
            /// </summary>
            public void Insert(int index, EffectScatterData value)
            {
                this.List.Insert(index, value);
            }
            public void Remove(EffectScatterData value)
            {
                this.List.Remove(value);
            }
            /// <summary>
            /// Copies the items into a new list. Changing that list does not change this
            /// collection, though the item objects themselves are shared.
            /// </summary>
            public List<EffectScatterData> ToList()
            {
                List<EffectScatterData> l = new List<EffectScatterData>();
                foreach (var v in List)
                    l.Add(v as EffectScatterData);
                return l;
            }
        }

        /// <summary>
        /// One point of the series. Structured serializes each one through the inherited
        /// Serialization(null), since no override is declared here.
        /// </summary>
        [Description("依靠 EffectScatterChart 来实现特效散点图(涟涟波纹)的动画效果")]
        [DesignTimeVisible(false)]
        public class EffectScatterData : ISerialization, ChartData
        {
            [Description("数据项名称。")]
            [DefaultValue(Symbol.notuse)]
            [Serialization(true, SerializationType.isString, "name")]
            public string Name { get; set; } = "";

            /// <summary>
            /// Initialized from Point.Empty through the implicit Point-to-PointF conversion, giving
            /// (0, 0).
            /// </summary>
            [Description("数据项值。")]
            [Serialization(true, SerializationType.isPointF_Value, "value")]
            public PointF Value { get; set; } = Point.Empty;

            [Description("单个数据标记的图形。")]
            [DefaultValue(Symbol.notuse)]
            [Serialization(true, SerializationType.isEnum, "symbol")]
            public Symbol Symbol { get; set; } = Symbol.notuse;

            [Description("单个数据标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10。")]
            [Serialization(true, SerializationType.isSizeF, "symbolSize")]
            public SizeF SymbolSize { get; set; } = SizeF.Empty;

            [Description("单个数据标记的旋转角度（而非弧度）。正值表示逆时针旋转。注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度。")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "symbolRotate")]
            public double SymbolRotate { get; set; } = int.MinValue;

            public Custom.CustomeSerialization CustomeSerialization { get; set; } = null;


            public EffectScatterData() { }

            /// <summary>
            /// Chains to the parameterless constructor first and then sets Value. The name overload
            /// below chains here, so every constructor leaves the other properties at their
            /// initializers.
            /// </summary>
            public EffectScatterData(PointF p)
                : this()
            {
                this.Value = p;
            }

            public EffectScatterData(string name, PointF p) : this(p)
            { this.Name = name; }
        }

        /// <summary>
        /// Label block used by EffectScatterChart.Label and by both LineChart.Label and
        /// LineChart.EndLabel.
        /// </summary>
        [Description("图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等")]
        public class Label_CoordinateSystem : TextStyle_Ext2
        {
            /// <summary>
            /// The new modifier hides the base class's Show. This nullable version, defaulting to
            /// null, is the one reached through a Label_CoordinateSystem reference.
            /// </summary>
            [Description("是否显示标签")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "show")]
            public new bool? Show { get; set; } = null;

            [Description("标签的位置")]
            [DefaultValue(LabelPosition_V2.notuse)]
            [Serialization(true, SerializationType.isEnum, "position")]
            public LabelPosition_V2 Position { get; set; } = LabelPosition_V2.notuse;

            [Description("距离图形元素的距离")]
            [DefaultValue(5)]
            [Serialization(true, SerializationType.isNumber, "distance")]
            public double Distance { get; set; } = 5;

            /// <summary>
            /// Serialized with the angle_90 type, matching the -90 to 90 degree range in its
            /// description; int.MinValue is the initial value.
            /// </summary>
            [Description("标签旋转。从 -90 度到 90 度。正值是逆时针")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.angle_90, "rotate")]
            public double Rotate { get; set; } = int.MinValue;

            [Description("是否对文字进行偏移。默认不偏移。例如：[30, 40] 表示文字在横向上偏移 30，纵向上偏移 40")]
            [Serialization(true, SerializationType.isPoint, "offset")]
            public Point Offset { get; set; } = Point.Empty;
        }
    }
}
