/*
 * Describes one boxplot series and renders it like the bar series: Structured builds a key/value
 * map and Serialization turns it into JavaScript text. Structured adds a derived boxWidth pair
 * only when both width bounds are set, then Additional entries whose keys are still free.
 * BoxplotData overrides both methods as well and composes its five statistics into one value
 * array. BoxplotDataCollection is the typed list behind Data.
 */
using iMESChart.Custom;
using iMESChart.Design;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;

namespace iMESChart.Option
{
    /// <summary>
    /// 盒须图
    /// </summary>
    public class BoxplotChart : ISerialization, IChart, ICoordinateSystem, ICartesian2d
    {
        #region 共用配置

        /// <summary>
        /// 图表类型。
        /// </summary>
        [Serialization(true, SerializationType.isEnum, "type")]
        public ChartType ChartType { get; } = ChartType.boxplot;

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

        #endregion 三轴(笛卡尔坐标系)配置

        #region 共用配置

        /// <summary>
        /// 系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列
        /// </summary>
        [Description("系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";

        #endregion 共用配置

        #region 图表配置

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
            // Nullable so that an unset option (null, the declared default) stays distinct from
            // false; HoverAnimation and Silent follow the same pattern.
            get { return this.legendHoverLink; }
            set { this.legendHoverLink = value; }
        }

        /// <summary>
        /// 是否开启 hover 在 box 上的动画效果。
        /// </summary>
        private bool? hoverAnimation = null;

        /// <summary>
        /// 是否开启 hover 在 box 上的动画效果
        /// </summary>
        [Description("是否开启 hover 在 box 上的动画效果")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "hoverAnimation")]
        public bool? HoverAnimation
        {
            get { return this.hoverAnimation; }
            set { this.hoverAnimation = value; }
        }

        /// <summary>
        /// box 的宽度的下限，数值范围在 [0, 1] 之间
        /// </summary>
        [Description("box 的宽度的下限")]
        [DefaultValue(-1d)]
        public double boxWidthMin { get; set; } = -1;

        /// <summary>
        /// box 的宽度的上限，数值范围在 [0, 1] 之间
        /// </summary>
        [Description("box 的宽度的上限")]
        [DefaultValue(-1d)]
        public double boxWidthMax { get; set; } = -1;

        /// <summary>
        /// 图形样式，有 normal 和 emphasis 两个状态，normal 是图形在默认状态下的样式；emphasis 是图形在高亮状态下的样式，比如在鼠标悬浮或者图例联动高亮时。
        /// </summary>
        [Description("盒须图样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle { get; set; } = new ItemStyle();

        /// <summary>
        /// 选中模式的配置，表示是否支持多个选中，默认关闭，支持布尔值和字符串，字符串取值可选'single'，'multiple'，'series' 分别表示单选，多选以及选择整个系列
        /// </summary>
        [Description("选中模式的配置，表示是否支持多个选中，默认关闭，支持布尔值和字符串，字符串取值可选'single'，'multiple'，'series' 分别表示单选，多选以及选择整个系列")]
        [DefaultValue(SelectedMode.notuse)]
        [Serialization(true, SerializationType.isEnum, "selectedMode")]
        public SelectedMode SelectedMode { get; set; } = SelectedMode.notuse;

        #endregion 图表配置

        #region 资料集合

        /// <summary>
        ///  系列中的数据内容数组。数组项通常为具体的数据项。
        /// </summary>
        [Description("系列中的数据内容数组。数组项通常为具体的数据项")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(BoxplotDataCollectionEditor), typeof(UITypeEditor))]
        [Serialization(true, SerializationType.isList, "data")]
        public BoxplotDataCollection Data { get; private set; } = new BoxplotDataCollection();

        #endregion 资料集合

        #region 辅助线配置

        /// <summary>
        /// 图表标线。
        /// </summary>
        [Description("图表标线。")]
        [Serialization(true, SerializationType.isStructuredObject, "markLine")]
        public MarkLine MarkLine { get; set; } = new MarkLine();

        #endregion 辅助线配置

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
        /// 额外属性key:echart option series key,value:javascript string
        /// </summary>
        [Description("额外属性key:echart option series key,value:javascript string")]
        public Dictionary<string, string> Additional { get; set; } = new Dictionary<string, string>();
        #endregion Additional

        #region 成员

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
        /// All options start at their initializers, so both box width bounds are -1 and Structured
        /// writes no boxWidth until both are set.
        /// </summary>
        public BoxplotChart()
        {
        }

        #endregion 构造函式

        #region InterfaceFunction

        /// <summary>
        /// Uses the same rendering path as the bar series: Structured builds the map, and
        /// Dictionary2JavaScriptString writes it into the initially empty string passed by
        /// reference.
        /// </summary>
        public override string Serialization(Dictionary<string, object> setting)
        {
            string result = "";
            Common.Dictionary2JavaScriptString(Structured(setting), ref result, true);

            return result;
        }

        /// <summary>
        /// Builds the series map from the attributed properties, then adds the derived boxWidth
        /// entry and any Additional keys not yet present.
        /// </summary>
        public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
        {
            // boxWidthMin and boxWidthMax carry no Serialization attribute, so their combined
            // entry is added by hand below.
            Dictionary<string, object> setM = Common.Property2Dictionary(this.Properties, this, setting);

            // Both bounds must be zero or more; leaving either at -1 omits boxWidth entirely. With
            // 0.2 and 0.6, boxWidth becomes a bracketed pair of the two values as Common.boundary
            // formats them, stored as text rather than as a list.
            if (this.boxWidthMin >= 0 && this.boxWidthMax >= 0)
                setM["boxWidth"] = "[" + Common.boundary(boxWidthMin, null) + "," + Common.boundary(boxWidthMax, null) + "]";

            //动态属性
            if (this.Additional != null)
            {
                // Runs after boxWidth is set, so an Additional "boxWidth" entry is ignored
                // whenever both bounds are set but used when they are not.
                foreach (string key in this.Additional.Keys)
                {
                    if (!setM.ContainsKey(key))
                        setM[key] = this.Additional[key];
                }
            }
            return setM;
        }

        #endregion InterfaceFunction
    }

    #region Data资料

    /// <summary>
    /// Typed CollectionBase wrapper for BoxplotData items, with the same behaviour as the bar data
    /// collection.
    /// </summary>
    public sealed class BoxplotDataCollection : System.Collections.CollectionBase
    {
        /// <summary>
        /// Out-of-range indexes throw; an element of another type yields null through the as cast.
        /// </summary>
        public BoxplotData this[int index]
        {
            get
            {
                return base.List[index] as BoxplotData;
            }
        }

        /// <summary>
        /// Returns the appended index, or -1 when the base list throws, which by default happens
        /// for a null value.
        /// </summary>
        public int Add(BoxplotData value)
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

        public int IndexOf(BoxplotData value)
        {
            return base.List.IndexOf(value);
        }

        /// <summary>
        /// Insert and Remove let base-list exceptions through: a bad index, a null value, or
        /// removing an item not in the list throws.
        /// </summary>
        public void Insert(int index, BoxplotData value)
        {
            base.List.Insert(index, value);
        }

        public void Remove(BoxplotData value)
        {
            base.List.Remove(value);
        }

        /// <summary>
        /// Shallow copy in list order; the returned list shares the item objects.
        /// </summary>
        public List<BoxplotData> ToList()
        {
            List<BoxplotData> l = new List<BoxplotData>();
            foreach (object o in base.List)
                l.Add(o as BoxplotData);

            return l;
        }
    }

    /// <summary>
    /// One boxplot item that overrides both rendering methods so that its five statistics become a
    /// single value array.
    /// </summary>
    public class BoxplotData : ISerialization, ChartData
    {
        /// <summary>
        /// Re-runs Structured on every call, so the text always reflects the current statistics.
        /// </summary>
        public override string Serialization(Dictionary<string, object> setting)
        {
            string result = "";
            Common.Dictionary2JavaScriptString(Structured(setting), ref result, true);

            return result;
        }

        public override Dictionary<string, object> Structured(Dictionary<string, object> setting)
        {
            // Min, Q1, Q2, Q3 and Max carry no Serialization attribute, so they are not converted
            // here; the assignment below writes them and replaces any value key the conversion
            // produced.
            Dictionary<string, object> setM = Common.Property2Dictionary(this.Properties, this, setting);

            // Order is fixed as min, Q1, median, Q3, max; for example 1, 2, 3, 4, 5 gives
            // [1,2,3,4,5]. Values left at their default are still written, as -2147483648.
            setM["value"] = "[" + Min.ToString() + "," + Q1 + "," + Q2 + "," + Q3 + "," + Max + "]";
            return setM;
        }

        /// <summary>
        /// 数据项名称，用于在提示框（详见tooltip.formatter）显示数据项名称。
        /// </summary>
        [Description("数据项名称")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";

        /// <summary>
        /// 最小值
        /// </summary>
        [Description("最小值")]
        [DefaultValue((double)int.MinValue)]
        public double Min { get; set; } = int.MinValue;

        /// <summary>
        /// 下四分位数、第一四分位数
        /// </summary>
        [Description("Q1")]
        [DefaultValue((double)int.MinValue)]
        public double Q1 { get; set; } = int.MinValue;

        /// <summary>
        /// 中位数、第二四分位数
        /// </summary>
        [Description("中位數")]
        [DefaultValue((double)int.MinValue)]
        public double Q2 { get; set; } = int.MinValue;

        /// <summary>
        /// 上四分位数、第三四分位数
        /// </summary>
        [Description("Q3")]
        [DefaultValue((double)int.MinValue)]
        public double Q3 { get; set; } = int.MinValue;

        /// <summary>
        /// 最大值。
        /// </summary>
        [Description("最大值")]
        [DefaultValue((double)int.MinValue)]
        public double Max { get; set; } = int.MinValue;

        public CustomeSerialization CustomeSerialization { get; set; } = null;
    }

    #endregion Data资料
}
