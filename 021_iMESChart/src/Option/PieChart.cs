/*
 * Describes one pie series and turns it into a key/value dictionary or a JavaScript string. Most
 * settings are properties tagged with Serialization attributes, and these go through
 * Common.Property2Dictionary. Center, radius and the Additional entries are written by hand in
 * Structured. Points come from Data, or, when Data is empty, are read temporarily from DataSource
 * using the Field_Item and Field_Value column names. Serialization always goes through Structured,
 * so both paths give the same content.
 */
using iMESChart.Design;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;

namespace iMESChart.Option
{
    /// <summary>
    /// 饼图图表类
    /// </summary>
    public class PieChart : ISerialization, IChart
    {
        /// <summary>
        /// 资料来源,如果未指定Data 则会从DataSource中的资料当作Data
        /// </summary>
        [Description("资料来源,如果未指定Data 则会从DataSource中的资料当作Data")]
        public DataTable DataSource { get; set; } = null;
        /// <summary>
        /// 资料来源的类别栏位名称
        /// </summary>
        [Description("资料来源的类别栏位名称")]
        public string Field_Item { get; set; } = "";
        /// <summary>
        /// 资料来源的资料值栏位名称
        /// </summary>
        [Description("资料来源的资料值栏位名称")]
        public string Field_Value { get; set; } = "";
        /// <summary>
        /// 指定当前系列使用的坐标系
        /// </summary>
        [Serialization(true, SerializationType.isEnum, "type")]
        public ChartType ChartType { get; } = ChartType.pie;

        /// <summary>
        /// 系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列。
        /// </summary>
        [Description("系列名称，用于tooltip的显示，legend 的图例筛选，在 setOption 更新数据和配置项时用于指定对应的系列")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";

        /// <summary>
        /// Readonly with a getter only and no assignment, so LegendHoverLink on this class stays
        /// null.
        /// </summary>
        private readonly bool? _legendHoverLink = null;
        /// <summary>
        /// [glabal ]是否启用图例 hover 时的联动高亮
        /// </summary>
        [Description("是否启用图例 hover 时的联动高亮")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "legendHoverLink")]
        public bool? LegendHoverLink { get { return _legendHoverLink; } }

        /// <summary>
        /// 选中模式的配置，表示是否支持多个选中，默认关闭，支持布尔值和字符串，字符串取值可选'single'，'multiple'，'series' 分别表示单选，多选以及选择整个系列
        /// </summary>
        [Description("选中模式的配置，表示是否支持多个选中，默认关闭，支持布尔值和字符串，字符串取值可选'single'，'multiple'，'series' 分别表示单选，多选以及选择整个系列")]
        [DefaultValue(SelectedMode.notuse)]
        [Serialization(true, SerializationType.isEnum, "selectedMode")]
        public SelectedMode SelectedMode { get; set; } = SelectedMode.notuse;

        /// <summary>
        /// 选中扇区的偏移距离
        /// </summary>
        [Description("选中扇区的偏移距离")]
        [DefaultValue(10)]
        [Serialization(true, SerializationType.isNumber_Positive, "selectedOffset")]
        public int SelectedOffset { get; set; } = 10;
        /// <summary>
        /// Null leaves ClockWise unset and distinct from false; the same pattern holds for the
        /// other nullable backing fields below.
        /// </summary>
        private bool? _clockwise = null;
        /// <summary>
        /// 饼图的扇区是否是顺时针排布。
        /// </summary>
        [Description("饼图的扇区是否是顺时针排布")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "clockwise")]
        public bool? ClockWise { get { return _clockwise; } set { _clockwise = value; } }

        /// <summary>
        /// 饼图的起始角度，支持范围[0, 360]
        /// </summary>
        [Description("起始角度，支持范围[0, 360]")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.angle_360, "startAngle")]
        public double StartAngle { get; set; } = int.MinValue;

        /// <summary>
        /// 最小的扇区角度（0 ~ 360），用于防止某个值过小导致扇区太小影响交互
        /// </summary>
        [Description("最小的扇区角度（0 ~ 360），用于防止某个值过小导致扇区太小影响交互")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.angle_360, "minAngle")]
        public double MinAngle { get; set; } = int.MinValue;

        /// <summary>
        /// 小于这个角度（0 ~ 360）的扇区，不显示标签（label 和 labelLine）
        /// </summary>
        [Description("小于这个角度（0 ~ 360）的扇区，不显示标签（label 和 labelLine）")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.angle_360, "minShowLabelAngle")]
        public double MinShowLabelAngle { get; set; } = int.MinValue;

        /// <summary>
        /// 是否展示成南丁格尔图，通过半径区分数据大小。可选择两种模式：
        /// 'radius'（扇区圆心角展现数据的百分比，半径展现数据的大小）
        /// 'area'（所有扇区圆心角相同，仅通过半径展现数据大小）。
        /// </summary>
        [Description("是否展示成南丁格尔图，通过半径区分数据大小。可选择两种模式")]
        [DefaultValue(RoseType.notuse)]
        [Serialization(true, SerializationType.isEnum, "roseType")]
        public RoseType RoseType { get; set; } = RoseType.notuse;
        /// <summary>
        /// Null keeps AvoidLabelOverlap unset instead of forcing true or false.
        /// </summary>
        private bool? _avoidLabelOverlap = null;
        /// <summary>
        /// 是否启用防止标签重叠策略，默认开启，在标签拥挤重叠的情况下会挪动各个标签的位置，防止标签间的重叠。如果不需要开启该策略，例如圆环图这个例子中需要强制所有标签放在中心位置，可以将该值设为 false
        /// </summary>
        [Description("是否启用防止标签重叠策略，默认开启，在标签拥挤重叠的情况下会挪动各个标签的位置，防止标签间的重叠。如果不需要开启该策略，例如圆环图这个例子中需要强制所有标签放在中心位置，可以将该值设为 false")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "avoidLabelOverlap")]
        public bool? AvoidLabelOverlap { get { return _avoidLabelOverlap; } set { _avoidLabelOverlap = value; } }

        /// <summary>
        /// Null keeps StillShowZeroSum unset, separate from an explicit false.
        /// </summary>
        private bool? _stillShowZeroSum = null;
        /// <summary>
        /// 是否在数据和为0（一般情况下所有数据为0） 的时候仍显示扇区
        /// </summary>
        [Description("是否在数据和为0（一般情况下所有数据为0） 的时候仍显示扇区")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "stillShowZeroSum")]
        public bool? StillShowZeroSum { get { return _stillShowZeroSum; } set { _stillShowZeroSum = value; } }
        /// <summary>
        /// 所有图形的 zlevel 值。
        /// </summary>
        [Description("所有图形的 zlevel 值。")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "zlevel")]
        public int Zlevel { get; set; } = int.MinValue;

        /// <summary>
        /// 离容器左侧的距离,如果设定LeftType会以LeftType为主
        /// </summary>
        [Description("离容器左侧的距离,如果设定LeftType会以LeftType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "left")]
        public double Left { get; set; } = -1;
        /// <summary>
        /// 离容器左侧的距离
        /// </summary>
        [Description("离容器左侧的距离")]
        [DefaultValue(LeftType.notuse)]
        [Serialization(true, SerializationType.isEnum, "left")]
        public LeftType LeftType { get; set; } = LeftType.notuse;

        /// <summary>
        /// 离容器上侧的距离,如果设定TopType会以TopType为主
        /// </summary>
        [Description("离容器上侧的距离,如果设定TopType会以TopType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "top")]
        public double Top { get; set; } = -1;
        /// <summary>
        /// 离容器左侧的距离
        /// </summary>
        [Description("离容器左侧的距离")]
        [DefaultValue(TopType.notuse)]
        [Serialization(true, SerializationType.isEnum, "top")]
        public TopType TopType { get; set; } = TopType.notuse;

        /// <summary>
        /// 离容器右侧的距离
        /// </summary>
        [Description("离容器右侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "right")]
        public double Right { get; set; } = -1;

        /// <summary>
        /// 离容器下侧的距离
        /// </summary>
        [Description("离容器下侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "bottom")]
        public double Bottom { get; set; } = -1;

        /// <summary>
        /// 饼图图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等。
        /// </summary>
        [Description("饼图图形上的文本标签，可用于说明图形的一些数据信息，比如值，名称等")]
        [Serialization(true, SerializationType.isStructuredObject_UseShow, "label")]
        public Label_Pie Label { get; set; } = new Label_Pie();
        /// <summary>
        /// Null keeps ShowEmptyCircle unset, separate from an explicit false.
        /// </summary>
        private bool? _showEmptyCircle = null;
        /// <summary>
        /// 是否在无数据的时候显示一个占位圆
        /// </summary>
        [Description("是否在无数据的时候显示一个占位圆")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "showEmptyCircle")]
        public bool? ShowEmptyCircle { get { return _showEmptyCircle; } set { _showEmptyCircle = value; } }

        /// <summary>
        /// 标签的视觉引导线配置。在 label 位置 设置为'outside'的时候会显示视觉引导线。
        /// </summary>
        [Description("标签的视觉引导线配置。在 label 位置 设置为'outside'的时候会显示视觉引导线")]
        [Serialization(true, SerializationType.isStructuredObject_UseShow, "labelLine")]
        public LabelLine_Pie LabelLine { get; set; } = new LabelLine_Pie();

        /// <summary>
        /// 图形样式
        /// </summary>
        [Description("图形样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle { get; set; } = new ItemStyle();

        /// <summary>
        /// 高亮状态的扇区和标签样式。
        /// </summary>
        [Description("高亮状态的扇区和标签样式。")]
        [Serialization(true, SerializationType.isStructuredObject, "emphasis")]
        public Emphasis_Pie Emphasis { get; set; } = new Emphasis_Pie();
        /// <summary>
        /// 饼图的中心（圆心）横坐标。支持设置成百分比
        /// </summary>
        [Description("饼图的中心（圆心）横坐标。支持设置成百分比")]
        [DefaultValue(0.5)]
        public double Center_X { get; set; } = 0.5;
        /// <summary>
        /// 饼图的中心（圆心）纵坐标。支持设置成百分比
        /// </summary>
        [Description("饼图的中心（圆心）纵坐标。支持设置成百分比")]
        [DefaultValue(0.5)]
        public double Center_Y { get; set; } = 0.5;
        /// <summary>
        /// 饼图的内半径,支持设置成百分比
        /// </summary>
        [Description("饼图的内半径,支持设置成百分比")]
        [DefaultValue(0.0)]
        public double RadiusInner { get; set; } = 0.0;
        /// <summary>
        /// 饼图的外半径,支持设置成百分比
        /// </summary>
        [Description("饼图的外半径,支持设置成百分比")]
        [DefaultValue(1.0)]
        public double RadiusOuter { get; set; } = 1;
        /// <summary>
        /// 系列中的数据内容数组。数组项可以为单个数值，
        /// </summary>
        [Description("系列中的数据内容数组。数组项可以为单个数值")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(PieDataCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Serialization(true, SerializationType.isList, "data")]
        public PieDataCollection Data { get; private set; } = new PieDataCollection();
        /// <summary>
        /// 图表标线。
        /// </summary>
        [Description("图表标线。")]
        [Serialization(true, SerializationType.isStructuredObject, "markLine")]
        public MarkLine MarkLine { get; set; } = new MarkLine();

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
        public PieChart()
        { }
        /// <summary>
        /// 建构式
        /// </summary>
        /// <param name="datasource"></param>
        /// <param name="item"></param>
        /// <param name="value"></param>
        public PieChart(DataTable datasource, string item, string value) : this()
        {
            // Only stores the table and column names and reads no rows. The rows are pulled into
            // Data later, each time Structured runs, so later edits to the table show up in the
            // next output.
            this.DataSource = datasource;
            // Field_Value names the column whose cell text becomes each point's Value.
            this.Field_Value = value;
            // Field_Item names the column whose cell text becomes each point's Name.
            this.Field_Item = item;
        }

        /// <summary>
        /// 虛擬方法
        /// </summary>
        /// <param name="setting"></param>
        /// <returns></returns>
        public override string Serialization(Dictionary<string, object> setting)
        {
            // Filled through the ref argument by Dictionary2JavaScriptString.
            string result = "";
            // Builds the dictionary with Structured first and converts it afterwards, so every
            // data, radius, center and Additional rule below also applies to the string output.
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
            // Records whether this call filled Data from DataSource, so that only rows added here
            // are removed at the end.
            bool queryData = false;
            // DataSource is used only when Data is empty, the table is not null and both column
            // names are non-empty and exist in the table. Any points in Data take priority, and a
            // missing column silently skips the table.
            if (this.Data.Count <= 0 && this.DataSource != null && string.IsNullOrEmpty(this.Field_Value) == false &&
                this.DataSource.Columns.Contains(this.Field_Value) && string.IsNullOrEmpty(this.Field_Item) == false &&
                this.DataSource.Columns.Contains(this.Field_Item))
            {
                queryData = true;
                // Each row becomes one PieData, with Name and Value taken from the cells as
                // ToString() text. For example, a row with item "A" and value 12 gives Name "A"
                // and Value "12".
                foreach (DataRow item in this.DataSource.Rows)
                    this.Data.Add(new PieData { Name = item[this.Field_Item].ToString(), Value = item[this.Field_Value].ToString() });
            }
            // Runs after Data has been filled, because Data is tagged for the "data" key and must
            // hold the table rows while the tagged properties are turned into entries.
            Dictionary<string, object> dic = Common.Property2Dictionary(this.Properties, this, setting);

            // A negative inner or outer radius acts as an off switch. With the defaults of 0 and 1
            // both tests pass, so "radius" is written by default as a two-item array text built
            // from Common.boundary of each value. Setting either value to -1 leaves the key out.
            // The assignment replaces any existing "radius" entry.
            if (RadiusInner >= 0 && RadiusOuter >= 0)
                dic["radius"] = "["+Common.boundary(RadiusInner) + "," + Common.boundary(RadiusOuter) + "]";
            // Works the same way for "center". The defaults of 0.5 and 0.5 always emit the key,
            // and a negative X or Y leaves it out.
            if (Center_X >= 0 && Center_Y >= 0)
                dic["center"] = "[" + Common.boundary(Center_X) + "," + Common.boundary(Center_Y) + "]";
            if (this.Additional != null)
            {
                // Extra raw entries are merged after all generated keys.
                foreach (var key in this.Additional.Keys)
                {
                    // An Additional key is added only when no generated entry already uses it. For
                    // example, "radius" in Additional is ignored while both radii are
                    // non-negative, and takes effect only when the built-in key was left out.
                    if (dic.ContainsKey(key) == false)
                        dic[key] = this.Additional[key];
				}
            }
            // Removes the rows added above so that Data is empty again after the call. The next
            // call therefore reads DataSource again instead of reusing stale points, and Data that
            // the caller filled is never cleared here.
            if (queryData)
                this.Data.Clear();
            // Returns the series entries, ready for Serialization or for an enclosing option to
            // merge.
            return dic;
        }
    }
}
