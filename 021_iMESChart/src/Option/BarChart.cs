/*
 * Describes one bar series and renders it as JavaScript object text: Serialization writes out the
 * dictionary that Structured builds. When no data items were set by hand, Structured first fills
 * Data from DataSource. It adds one item per table row, or, when the caller's setting carries a
 * SharedCoordinatesColumns set, one item per shared category looked up through the Field_Item
 * column. It then converts the attributed properties with Common.Property2Dictionary and adds
 * Additional entries whose keys are not already present. Finally it empties Data again, so the
 * table stays the source on the next call. BarDataCollection is the typed list behind Data, and
 * BarData holds one item's name and string value.
 */
using iMESChart.Custom;
using iMESChart.Design;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.Drawing.Design;

namespace iMESChart.Option
{
    /// <summary>
    /// 柱状图
    /// </summary>
    public class BarChart : ISerialization, IChart, ICoordinateSystem, ICartesian2d
    {
        #region 资料来源

        /// <summary>
        /// 资料来源,如果未指定Data 则会从DataSource中的资料当作Data
        /// </summary>
        [Description("资料来源,如果未指定Data 则会从DataSource中的资料当作Data")]
        [DefaultValue(null)]
        public DataTable DataSource { get; set; } = null;

        /// <summary>
        /// 资料来源的类别栏位名称
        /// </summary>
        [Description("资料来源的类别栏位名称")]
        [DefaultValue("")]
        public string Field_Item { get; set; } = "";

        /// <summary>
        /// 资料来源的资料值栏位名称
        /// </summary>
        [Description("资料来源的资料值栏位名称")]
        [DefaultValue("")]
        public string Field_Value { get; set; } = "";

        #endregion 资料来源

        #region 共用配置

        /// <summary>
        /// 图表类型。
        /// </summary>
        [DefaultValue(ChartType.bar)]
        [Serialization(true, SerializationType.isEnum, "type")]
        public ChartType ChartType { get; } = ChartType.bar;

        /// <summary>
        /// 系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列
        /// </summary>
        [Description("系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";

        #endregion 共用配置

        #region 三轴(笛卡尔坐标系)配置

        /// <summary>
        /// 该系列使用的坐标系。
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
        /// 使用的极坐标系的 index，在单个图表实例中存在多个极坐标系的时候有用。
        /// </summary>
        [Description("使用的极坐标系的 index，在单个图表实例中存在多个极坐标系的时候有用")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "polarIndex")]
        public int PolarIndex { get; set; } = int.MinValue;

        #endregion 三轴(笛卡尔坐标系)配置

        #region 图表配置

        /// <summary>
        /// 图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等。
        /// </summary>
        [Description("图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等")]
        [Serialization(true, SerializationType.isStructuredObject, "label")]
        public Label_CoordinateSystem Label { get; set; } = new Label_CoordinateSystem();

        /// <summary>
        /// 标签的视觉引导线配置。
        /// </summary>
        [Description("标签的视觉引导线配置")]
        [Serialization(true, SerializationType.isStructuredObject, "labelLine")]
        public LabelLine LabelLine { get; set; } = new LabelLine();

        /// <summary>
        /// 图形样式，有 normal 和 emphasis 两个状态，normal 是图形在默认状态下的样式；emphasis 是图形在高亮状态下的样式，比如在鼠标悬浮或者图例联动高亮时。
        /// </summary>
        [Description("图形样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle { get; set; } = new ItemStyle();

        /// <summary>
        /// 选中模式的配置，表示是否支持多个选中，默认关闭，支持布尔值和字符串，字符串取值可选'single'，'multiple'，'series' 分别表示单选，多选以及选择整个系列
        /// </summary>
        [Description("选中模式的配置，表示是否支持多个选中，默认关闭，支持布尔值和字符串，字符串取值可选'single'，'multiple'，'series' 分别表示单选，多选以及选择整个系列")]
        [DefaultValue(SelectedMode.notuse)]
        [Serialization(true, SerializationType.isEnum, "selectedMode")]
        public SelectedMode SelectedMode { get; set; } = SelectedMode.notuse;

        /// <summary>
        /// 数据堆叠，同个类目轴上系列配置相同的stack值可以堆叠放置。
        /// </summary>
        [Description("数据堆叠，同个类目轴上系列配置相同的stack值可以堆叠放置")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "stack")]
        public string Stack { get; set; } = "";

        /// <summary>
        /// 同一系列的柱间距离，默认为类目间距的20%，可设固定值。
        /// </summary>
        [Description("同一系列的柱间距离，默认为类目间距的20%，可设固定值")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "barCategoryGap")]
        public double BarCategoryGap { get; set; } = -1;

        #endregion 图表配置

        #region 优化

        /// <summary>
        /// 开启绘制优化的阈值。
        /// </summary>
        [Description("开启绘制优化的阈值")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_1To, "largeThreshold")]
        public int LargeThreshold { get; set; } = int.MinValue;

        #endregion 优化

        #region 资料集合

        /// <summary>
        ///  系列中的数据内容数组。数组项通常为具体的数据项。
        /// </summary>
        [Description("系列中的数据内容数组。数组项通常为具体的数据项")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(BarDataCollectionEditor), typeof(UITypeEditor))]
        [Serialization(true, SerializationType.isList, "data")]
        public BarDataCollection Data { get; private set; } = new BarDataCollection();

        #endregion 资料集合

        #region 高级配置

        /// <summary>
        /// 所有图形的 zlevel 值。
        /// </summary>
        [Description("所有图形的 zlevel 值。")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "zlevel")]
        public int Zlevel { get; set; } = int.MinValue;

        #endregion 高级配置

        #region Additional
        /// <summary>
        /// 额外属性key:echart series key,value:javascript string
        /// </summary>
        [Description("额外属性key:echart series key,value:javascript string")]
        public Dictionary<string, string> Additional { get; set; } = new Dictionary<string, string>();
        #endregion Additional

        #region 成员
        /// <summary>
        /// 是否启用图例 hover 时的联动高亮。
        /// </summary>
        private bool? legendHoverLink = null;

        /// <summary>
        /// 是否启用图例 hover 时的联动高亮
        /// </summary>
        [Description("是否启用图例 hover 时的联动高亮")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "legendHoverLink")]
        public bool? LegendHoverLink
        {
            // The nullable backing field gives three states, so null (the declared default) stays
            // distinct from an explicit false; RoundCap, ShowBackground, Large and Silent below
            // follow the same pattern.
            get { return this.legendHoverLink; }
            set { this.legendHoverLink = value; }
        }

        /// <summary>
        /// 是否在环形柱条两侧使用圆弧效果。
        /// </summary>
        private bool? roundCap = null;

        /// <summary>
        /// 是否在环形柱条两侧使用圆弧效果
        /// </summary>
        [Description("是否在环形柱条两侧使用圆弧效果")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "roundCap")]
        public bool? RoundCap
        {
            get { return this.roundCap; }
            set { this.roundCap = value; }
        }

        /// <summary>
        /// 是否显示柱条的背景色。通过 backgroundStyle 配置背景样式。
        /// </summary>
        private bool? showBackground = null;

        /// <summary>
        /// 是否显示柱条的背景色。通过 backgroundStyle 配置背景样式
        /// </summary>
        [Description("是否显示柱条的背景色。通过 backgroundStyle 配置背景样式")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "showBackground")]
        public bool? ShowBackground
        {
            get { return this.showBackground; }
            set { this.showBackground = value; }
        }

        /// <summary>
        /// 是否开启大数据量优化，在数据图形特别多而出现卡顿时候可以开启。开启后配合 largeThreshold 在数据量大于指定阈值的时候对绘制进行优化。缺点：优化后不能自定义设置单个数据项的样式。
        /// </summary>
        private bool? large = null;

        /// <summary>
        /// 是否开启大数据量优化，在数据图形特别多而出现卡顿时候可以开启。开启后配合 largeThreshold 在数据量大于指定阈值的时候对绘制进行优化。缺点：优化后不能自定义设置单个数据项的样式
        /// </summary>
        [Description("是否开启大数据量优化，在数据图形特别多而出现卡顿时候可以开启。开启后配合 largeThreshold 在数据量大于指定阈值的时候对绘制进行优化。缺点：优化后不能自定义设置单个数据项的样式")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "large")]
        public bool? Large
        {
            get { return this.large; }
            set { this.large = value; }
        }

        /// <summary>
        /// 图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。
        /// </summary>
        private bool? silent = null;

        /// <summary>
        /// 图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。
        /// </summary>
        [Description("图形是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "silent")]
        public bool? Silent
        {
            get { return this.silent; }
            set { this.silent = value; }
        }

        #endregion 成员

        #region 构造函式

        /// <summary>
        /// Leaves every property at its initializer; Data starts as an empty collection, so
        /// Structured falls back to DataSource once a table is assigned.
        /// </summary>
        public BarChart()
        {
        }

        /// <summary>
        /// Stores the table and the two column names without checking them; Structured checks that
        /// the columns exist each time it runs and skips the table fill when Field_Value is not a
        /// column.
        /// </summary>
        public BarChart(DataTable datasource, string item, string value) : this()
        {
            this.DataSource = datasource;
            this.Field_Item = item;
            this.Field_Value = value;
        }

        #endregion 构造函式

        #region InterfaceFunction

        /// <summary>
        /// Each call re-runs Structured, including its temporary fill of Data, and
        /// Dictionary2JavaScriptString writes the resulting map into the initially empty string
        /// passed by reference.
        /// </summary>
        public override string Serialization(Dictionary<string, object> setting)
        {
            string result = "";
            Common.Dictionary2JavaScriptString(Structured(setting), ref result, true);

            return result;
        }

        /// <summary>
        /// Returns this series as a key/value map; setting is passed on to
        /// Common.Property2Dictionary and may carry a SharedCoordinatesColumns set that decides how
        /// table rows become data items.
        /// </summary>
        public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
        {
            // Records whether Data was filled from the table here, so that exactly those items are
            // removed before returning.
            bool isDataChangeToDatasource = false;
            // The table is used only when no items were set by hand, the table exists and it has a
            // Field_Value column; for example, a Data holding one item ignores DataSource
            // entirely, and an empty Field_Value leaves Data empty.
            if (Data.Count <= 0 && DataSource != null && !string.IsNullOrEmpty(Field_Value) && DataSource.Columns.Contains(Field_Value))
            {
                isDataChangeToDatasource = true;
                // With a shared category set, the output holds one item per entry of that set
                // instead of one per row, so every series given the same set gets the same number
                // of items in the same order.
                if (setting.ContainsKey("SharedCoordinatesColumns"))
                {
                    var l = setting["SharedCoordinatesColumns"] as HashSet<string>;
                    foreach (var sharedCoordinateColumn in l)
                    {
                        // count stays -1 when Field_Item is not a column of the table, which sends
                        // every shared category to the "-" branch below.
                        int count = -1;
                        string value = "";
                        if (!string.IsNullOrEmpty(Field_Value) && DataSource.Columns.Contains(Field_Item))
                        {
                            // Builds a DataTable.Select filter such as Item='A' for category A
                            // when Field_Item is "Item"; doubling single quotes keeps a category
                            // like O'Neil a valid literal (Item='O''Neil'), and a null category is
                            // matched as an empty string.
                            var rs = DataSource.Select(Field_Item + "='" + (sharedCoordinateColumn ?? "").Replace("'", "''") + "'");
                            count = rs.Length;
                            // Only the first matching row is used: rows A=5 and A=9 give the value
                            // "5" for category A.
                            value = rs.Length > 0 ? rs[0][Field_Value].ToString() : "";
                        }
                        // Example: shared set {A, B, C} against rows A=5 and C=7 yields items "5",
                        // "-", "7" in the set's enumeration order; "-" is the ECharts placeholder
                        // for a missing value.
                        if (count > 0)
                            Data.Add(new BarData() { Value = value });
                        else
                            Data.Add(new BarData() { Value = "-" });
                    }
                }
                else
                {
                    // Without a shared set, each row in table order becomes one item whose value
                    // is the Field_Value cell's ToString; a DBNull cell becomes an empty string
                    // and Name stays empty.
                    foreach (DataRow r in DataSource.Rows)
                        Data.Add(new BarData() { Value = r[Field_Value].ToString() });
                }
            }

            // Data has to be filled before this call because the data list is one of the
            // attributed properties converted here.
            Dictionary<string, object> setM = Common.Property2Dictionary(this.Properties, this, setting);

            //动态属性
            if (this.Additional != null)
            {
                // Additional only adds keys the converted properties did not produce; for example
                // Additional["stack"] is dropped when "stack" is already in the map, so it cannot
                // override an attributed property.
                foreach (string key in this.Additional.Keys)
                {
                    if (!setM.ContainsKey(key))
                        setM[key] = this.Additional[key];
                }
            }

            // Clearing the items added above leaves Data empty again, so the next call refills it
            // from the current table instead of doubling the items; Data was empty on entry, so
            // nothing set by hand is lost.
            if (isDataChangeToDatasource)
                Data.Clear();

            return setM;
        }

        #endregion InterfaceFunction
    }

    #region Data资料

    /// <summary>
    /// Typed wrapper over CollectionBase holding BarData items; it is the collection type that the
    /// Data property and its designer editor work with.
    /// </summary>
    public sealed class BarDataCollection : System.Collections.CollectionBase
    {
        /// <summary>
        /// Read-only indexer; an out-of-range index throws ArgumentOutOfRangeException from the
        /// base list, and an element that is not a BarData comes back as null because of the as
        /// cast.
        /// </summary>
        public BarData this[int index]
        {
            get
            {
                return base.List[index] as BarData;
            }
        }

        /// <summary>
        /// Returns the new item's index, or -1 instead of throwing when the base list rejects the
        /// value; CollectionBase rejects null by default, so Add(null) returns -1.
        /// </summary>
        public int Add(BarData value)
        {
            try
            {
                base.List.Add(value);
                return base.List.Count - 1;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        /// <summary>
        /// Returns -1 when the item is not present.
        /// </summary>
        public int IndexOf(BarData value)
        {
            return base.List.IndexOf(value);
        }

        /// <summary>
        /// Unlike Add, failures propagate: an index below zero or beyond Count, or a null value,
        /// throws.
        /// </summary>
        public void Insert(int index, BarData value)
        {
            base.List.Insert(index, value);
        }

        /// <summary>
        /// CollectionBase throws ArgumentException when the item is not in the list, so removing an
        /// absent item is not a silent no-op.
        /// </summary>
        public void Remove(BarData value)
        {
            base.List.Remove(value);
        }

        /// <summary>
        /// Copies the items into a new list in order; that list is independent of the collection
        /// but holds the same BarData objects.
        /// </summary>
        public List<BarData> ToList()
        {
            List<BarData> l = new List<BarData>();
            foreach (object o in base.List)
                l.Add(o as BarData);

            return l;
        }
    }

    /// <summary>
    /// One bar data item: Name and Value are attributed for serialization, and Value is kept as a
    /// string so table cells and the "-" placeholder fit without conversion.
    /// </summary>
    public class BarData : ISerialization, ChartData
    {
        public BarData()
        {
        }

        /// <summary>
        /// 数据项名称，用于在提示框（详见tooltip.formatter）显示数据项名称。
        /// </summary>
        [Description("数据项名称")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";

        /// <summary>
        /// 数据项值。
        /// </summary>
        [Description("数据值")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "value")]
        public string Value { get; set; } = "";

        public CustomeSerialization CustomeSerialization { get; set; } = null;
    }

    #endregion Data资料
}
