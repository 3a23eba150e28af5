/*
 * Describes a line series and turns it into a JavaScript object literal, with the same split
 * between Serialization and Structured as the scatter series. When no points were added by hand,
 * Structured fills Data from a DataTable: either one point per row, or one point per shared
 * category listed in the settings. It then builds the dictionary while those points sit in Data,
 * merges Additional, and empties Data again so the next call rebuilds the points from the current
 * table. LineDataCollection hands its custom serializer to points as they are added, and LineData
 * uses that serializer when one is present. LineData_Time writes a time-value pair instead.
 */
using iMESChart.Design;
using iMESChart.Option;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Design;

namespace iMESChart
{
    namespace Option
    {
        [Serialization(true, SerializationType.isStructuredObject, null, true)]
        [Description("折线图是用折线连接各个数据点的图表，折线图可以显示随时间（根据常用比例设置）而变化的连续数据，因此非常适用于显示在相等时间间隔下数据的趋势。")]
        [DesignTimeVisible(false)]
        public class LineChart : ISerialization, IChart, ICoordinateSystem, ICartesian2d
        {
            /// <summary>
            /// Read only inside Structured, and only while Data is empty. Field_Value must name one
            /// of its columns, or no points are generated.
            /// </summary>
            [Description("资料来源,如果未指定Data 则会从DataSource中的资料当作Data")]
            public DataTable DataSource { get; set; } = null;

            /// <summary>
            /// Column matched against each shared category name. When it is not a column of
            /// DataSource, every shared category becomes "-".
            /// </summary>
            [Description("资料来源的类别栏位名称")]
            public string Field_Item { get; set; } = "";

            /// <summary>
            /// Column whose cell text becomes each generated point's Value.
            /// </summary>
            [Description("资料来源的资料值栏位名称")]
            public string Field_Value { get; set; } = "";

            [Serialization(true, SerializationType.isEnum, "type")]
            public ChartType ChartType => ChartType.line;

            [Description("系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列")]
            [DefaultValue("")]
            [Serialization(true, SerializationType.isString, "name")]
            public string Name { get; set; } = "";

            [Description("该系列使用的坐标系")]
            [DefaultValue(CoordinateSystem.cartesian2d)]
            [Serialization(true, SerializationType.isEnum, "coordinateSystem")]
            public CoordinateSystem CoordinateSystem { get; set; } = CoordinateSystem.cartesian2d;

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

            [Description("标记的图形")]
            [DefaultValue(Symbol.notuse)]
            [Serialization(true, SerializationType.isEnum, "symbol")]
            public Symbol Symbol { get; set; } = Symbol.notuse;

            [Description("标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isSizeF, "symbolSize")]
            public SizeF? SymbolSize { get; set; } = null;

            [Description("标记的旋转角度（而非弧度）。正值表示逆时针旋转。注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "symbolRotate")]
            public double SymbolRotate { get; set; } = int.MinValue;

            [Description("是否显示 symbol, 如果 false 则只有在 tooltip hover 的时候显示")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "showSymbol")]
            public bool? ShowSymbol { get; set; } = null;

            [Description("是否启用图例 hover 时的联动高亮")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "legendHoverLink")]
            public bool? LegendHoverLink { get; set; } = null;

            [Description("数据堆叠，同个类目轴上系列配置相同的stack值后，后一个系列的值会在前一个系列的值上相加")]
            [DefaultValue("")]
            [Serialization(true, SerializationType.isString, "stack")]
            public string Stack { get; set; } = "";

            [Description("是否连接空数据。")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "connectNulls")]
            public bool? connectNulls { get; set; } = null;

            [Description("是否平滑曲线显示")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "smooth")]
            public bool? Smooth { get; set; } = null;

            [Description("是否是阶梯线图。可以设置为 true 显示成阶梯线图，也支持设置成 'start', 'middle', 'end' 分别配置在当前点，当前点与下个点的中间点，下个点拐弯")]
            [DefaultValue(Step.notuse)]
            [Serialization(true, SerializationType.isEnum, "step")]
            public Step Step { get; set; } = Step.notuse;

            [Description("图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等")]
            [Serialization(true, SerializationType.isStructuredObject, "label")]
            public Label_CoordinateSystem Label { get; set; } = new Label_CoordinateSystem();

            [Description("折线端点的标签")]
            [Serialization(true, SerializationType.isStructuredObject, "endLabel")]
            public Label_CoordinateSystem EndLabel { get; set; } = new Label_CoordinateSystem();

            [Description("标签的视觉引导线配置")]
            [Serialization(true, SerializationType.isStructuredObject, "labelLine")]
            public LabelLine_Ext LabelLine { get; set; } = new LabelLine_Ext();

            [Description("折线拐点标志的样式")]
            [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
            public ItemStyle ItemStyle { get; set; } = new ItemStyle();

            [Description("线条样式")]
            [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
            public LineStyle LineStyle { get; set; } = new LineStyle();

            [Description("选中模式的配置，表示是否支持多个选中，默认关闭，支持布尔值和字符串，字符串取值可选'single'，'multiple'，'series' 分别表示单选，多选以及选择整个系列")]
            [DefaultValue(SelectedMode.notuse)]
            [Serialization(true, SerializationType.isEnum, "selectedMode")]
            public SelectedMode SelectedMode { get; set; } = SelectedMode.notuse;

            [Description("图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。")]
            [DefaultValue(null)]
            [Serialization(true, SerializationType.isBool_Nul, "silent")]
            public bool? Silent { get; set; } = null;

            /// <summary>
            /// Unlike the scatter series, Data has a Serialization attribute for the "data" key.
            /// Generated points must therefore be in it before Common.Property2Dictionary builds
            /// the dictionary.
            /// </summary>
            [Description("系列中的数据内容数组。数组项通常为具体的数据项")]
            [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
            [Editor(typeof(LineDataCollectionEditor), typeof(UITypeEditor))]
            [Serialization(true, SerializationType.isList_Serialization, "data")]
            public LineDataCollection Data { get; private set; } = new LineDataCollection();

            [Description("图表标线。")]
            [Serialization(true, SerializationType.isStructuredObject, "markLine")]
            public MarkLine MarkLine { get; set; } = new MarkLine();

            [Description("所有图形的 zlevel 值。")]
            [DefaultValue(int.MinValue)]
            [Serialization(true, SerializationType.isNumber, "zlevel")]
            public int Zlevel { get; set; } = int.MinValue;

            [Description("额外属性key:echart option series key,value:javascript string")]
            public Dictionary<string, string> Additional { get; set; } = new Dictionary<string, string>();


            public LineChart()
            { }

            /// <summary>
            /// Only stores the table and column names; nothing is read from the table until
            /// Structured runs.
            /// </summary>
            public LineChart(DataTable datasource, string item, string value) : this()
            {
                DataSource = datasource;
                Field_Item = item;
                Field_Value = value;
            }

            public override string Serialization(Dictionary<string, object> setting)
            {
                string s = "";
                Common.Dictionary2JavaScriptString(Structured(setting), ref s, true);
                return s;
            }

            /// <summary>
            /// Data is changed during the call when points are generated, and it is restored to
            /// empty before the method returns.
            /// </summary>
            public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
            {
                // auto records that the points below were generated, so they can be removed before
                // returning.
                bool auto = false;
                // Generation needs all of the following: an empty Data, a table, and a non-empty
                // Field_Value naming one of the table's columns. Otherwise Data is serialized as
                // it stands.
                if (Data.Count <= 0 && DataSource != null && !string.IsNullOrEmpty(Field_Value) && DataSource.Columns.Contains(Field_Value))
                {
                    auto = true;
                    // In this branch setting must not be null. The SharedCoordinatesColumns entry
                    // must be a HashSet<string>, because the as cast yields null otherwise and the
                    // foreach then throws. One point is written per entry, in the set's
                    // enumeration order, so the point count equals the set's size whatever the
                    // table's row count.
                    if (setting.ContainsKey("SharedCoordinatesColumns"))
                    {
                        HashSet<string> item = setting["SharedCoordinatesColumns"] as HashSet<string>;
                        foreach (string str in item)
                        {
                            // count stays -1 when Field_Item is not a column, which sends the
                            // entry to the "-" branch.
                            int count = -1;
                            string value = "";
                            if (!string.IsNullOrEmpty(Field_Value) && DataSource.Columns.Contains(Field_Item))
                            {
                                // Single quotes in the category are doubled so DataTable.Select
                                // reads them as literal text, and a null category is compared as
                                // an empty string. Only the first matching row is used. Example:
                                // categories A and B against a table that holds only a row for A
                                // with value 10 produce the values 10 and -.
                                DataRow[] ds = DataSource.Select(Field_Item + "='" + (str ?? "").Replace("'", "''") + "'");
                                count = ds.Length;
                                if (count > 0)
                                    value = ds[0][Field_Value].ToString();
                            }

                            // Data.Add also gives each new point the collection's custom
                            // serializer.
                            if (count > 0)
                                Data.Add(new LineData { Value = value });
                            else
                                Data.Add(new LineData { Value = "-" });
                        }
                    }
                    else
                    {
                        // Without shared categories, every row becomes one point in row order,
                        // using only Field_Value; Field_Item is not read here.
                        foreach (DataRow dr in DataSource.Rows)
                            Data.Add(new LineData { Value = dr[Field_Value].ToString() });
                    }
                }

                // Built only after the generation step, so the generated points are present while
                // the dictionary is created.
                Dictionary<string, object> dic = Common.Property2Dictionary(Properties, this, setting);

                // A null Additional is skipped, and generated keys win over Additional keys with
                // the same name.
                if (Additional != null)
                {
                    foreach (string key in Additional.Keys)
                    {
                        if (!dic.ContainsKey(key))
                            dic[key] = Additional[key];
                    }
                }
                // Generated points are removed after the dictionary is built, so the next call
                // regenerates them from the table as it is then. Points added by hand are never
                // cleared, because auto stays false for them.
                if (auto) Data.Clear();
                return dic;
            }
        }

        /// <summary>
        /// Keeps one custom serializer and copies it onto points. Add sets it on each new value,
        /// and SetCustomeSerialization sets it on the points already present. Insert does not set
        /// it, so an inserted point keeps whatever it had.
        /// </summary>
        public sealed class LineDataCollection : CollectionBase, global::iMESChart.Option.ChartDataCollection
        {
            private iMESChart.Custom.CustomeSerialization Custome = null;
            public LineData this[int index]
            {
                get
                { return this.List[index] as LineData; }
            }
            /// <summary>
            /// Returns Count - 1 after the append, or -1 when any step throws. A null value fails
            /// on the assignment and yields -1 without being added.
            /// </summary>
            public int Add(LineData value)
            {
                try
                {
                    value.CustomeSerialization = Custome;
                    this.List.Add(value);
                    return List.Count - 1;
                }
                catch (Exception)
                { return -1; }
            }

            public int IndexOf(LineData value)
            {
                return List.IndexOf(value);
            }

            public void Insert(int index, LineData value)
            {
                this.List.Insert(index, value);
            }
            public void Remove(LineData value)
            {
                this.List.Remove(value);
            }
            public List<LineData> ToList()
            {
                List<LineData> l = new List<LineData>();
                foreach (var v in List)
                    l.Add(v as LineData);
                return l;
            }
            /// <summary>
            /// Stores the serializer for later Add calls and applies it to every current element
            /// that is a ChartData; passing null clears it on those elements the same way.
            /// </summary>
            public void SetCustomeSerialization(iMESChart.Custom.CustomeSerialization custom)
            {
                Custome = custom;
                foreach (var obj in this)
                    if (obj is ChartData)
                        (obj as ChartData).CustomeSerialization = Custome;
            }
        }

        /// <summary>
        /// Point of a line series. Serialization defers to the assigned CustomeSerialization,
        /// passing the point and its Properties, and otherwise uses the base implementation.
        /// </summary>
        public class LineData : ISerialization, ChartData
        {
            public override string Serialization(Dictionary<string, object> setting)
            {
                if (CustomeSerialization != null)
                    return CustomeSerialization.Serialization(this, Properties, setting);
                return base.Serialization(setting);
            }

            [Description("数据项名称")]
            [DefaultValue("")]
            [Serialization(true, SerializationType.isString, "name")]
            public string Name { get; set; } = "";

            /// <summary>
            /// Value is a string, so a table cell's ToString result or the "-" entry is stored
            /// unchanged.
            /// </summary>
            [Description("数据值")]
            [DefaultValue("")]
            [Serialization(true, SerializationType.isString, "value")]
            public string Value { get; set; } = "";

            public Custom.CustomeSerialization CustomeSerialization { get; set; } = null;
        }

        /// <summary>
        /// Time-axis point. Its Serialization replaces LineData's output entirely, so neither the
        /// custom serializer nor Name is used.
        /// </summary>
        [Description("時間軸式數據")]
        [DesignTimeVisible(false)]
        public class LineData_Time : LineData
        {
            /// <summary>
            /// Has no initializer, so an unset Time is DateTime.MinValue.
            /// </summary>
            [Description("數據的時間")]
            public DateTime Time { get; set; }
            /// <summary>
            /// Writes a JavaScript pair of [time, value]; the value is escaped for a
            /// single-quoted JavaScript string literal.
            /// </summary>
            public override string Serialization(Dictionary<string, object> setting)
            {
                // Time is formatted with TimeFormat, followed by the escaped Value, and a null
                // Value is written as an empty string. With the default "yyyy/MM/dd", the output
                // is year, month and day separated by the current culture's date separator, which
                // the "/" in a custom format stands for.
                return string.Format("['{0}','{1}']", this.Time.ToString(this.TimeFormat), Common.Escape(this.Value ?? ""));
            }

            /// <summary>
            /// Read only by Serialization above.
            /// </summary>
            [Description("時間的格式化字串")]
            [DefaultValue("yyyy/MM/dd")]
            public string TimeFormat { get; set; } = "yyyy/MM/dd";
        }
    }
}
