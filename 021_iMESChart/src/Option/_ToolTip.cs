/*
 * Describes the chart tooltip and its axis pointer. ToolTip holds visibility, a formatter string,
 * the trigger kind and an axis-pointer object; TooTipAxisPointer holds the pointer type and the
 * axis it follows. Each property carries a SerializationAttribute with its output key and value
 * kind and a Description for the property grid, and each scalar property starts at the same value
 * as its DefaultValue: null for the flag, an empty formatter and notuse for the enums.
 */
using System;
using System.ComponentModel;

namespace iMESChart.Option
{
    /// <summary>
    /// 提示框组件
    /// </summary>
    public class ToolTip : ISerialization
    {
        /// <summary>
        /// Three-state flag starting at null, kept apart from an explicit true or false.
        /// </summary>
        private bool? _Show = null;
        /// <summary>
        /// 是否显示提示框组件
        /// </summary>
		[Description("是否显示提示框组件")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get { return _Show; }
            set { _Show = value; }
        }

        /// <summary>
        /// 提示框浮层内容格式器，支持字符串模板和回调函数两种形式。模板变量有 {a}, {b}，{c}，{d}，{e}，分别表示系列名，数据名，数据值等。 在 trigger 为 'axis' 的时候，会有多个系列的数据，此时可以通过 {a0}, {a1}, {a2} 这种后面加索引的方式表示系列的索引。不同图表类型下的 {a}，{b}，{c}，{d} 含义不一样。 其中变量{a}, {b}, {c}, {d}在不同图表类型下代表数据含义为：折线（区域）图、柱状（条形）图、K线图 : {a}（系列名称），{b}（类目值），{c}（数值）, {d}（无）散点图（气泡）图 : {a}（系列名称），{b}（数据名称），{c}（数值数组）, {d}（无）地图 : {a}（系列名称），{b}（区域名称），{c}（合并数值）, {d}（无）饼图、仪表盘、漏斗图: {a}（系列名称），{b}（数据项名称），{c}（数值）, {d}（百分比）更多其它图表模板变量的含义可以见相应的图表的 label.formatter 配置项。
        /// </summary>
        /// <value>The formatter.</value>
		[Description("提示框浮层内容格式器，支持字符串模板和回调函数两种形式。模板变量有 {a}, {b}，{c}，{d}，{e}，分别表示系列名，数据名，数据值等。 在 trigger 为 'axis' 的时候，会有多个系列的数据，此时可以通过 {a0}, {a1}, {a2} 这种后面加索引的方式表示系列的索引。不同图表类型下的 {a}，{b}，{c}，{d} 含义不一样。 其中变量{a}, {b}, {c}, {d}在不同图表类型下代表数据含义为：折线（区域）图、柱状（条形）图、K线图 : {a}（系列名称），{b}（类目值），{c}（数值）, {d}（无）散点图（气泡）图 : {a}（系列名称），{b}（数据名称），{c}（数值数组）, {d}（无）地图 : {a}（系列名称），{b}（区域名称），{c}（合并数值）, {d}（无）饼图、仪表盘、漏斗图: {a}（系列名称），{b}（数据项名称），{c}（数值）, {d}（百分比）更多其它图表模板变量的含义可以见相应的图表的 label.formatter 配置项。")]
        [System.ComponentModel.DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString_Func, "formatter")]
        public string Formatter { get; set; } = "";

        /// <summary>
        /// Starts at notuse, matching DefaultValue, so the trigger counts as default until chosen.
        /// </summary>
        private ToolTipTrigger _Trigger = ToolTipTrigger.notuse;
        /// <summary>
        /// 触发类型
        /// </summary>
		[Description("触发类型")]
        [System.ComponentModel.DefaultValue(Option.ToolTipTrigger.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "trigger")]
        public ToolTipTrigger Trigger
        {
            get { return _Trigger; }
            set { _Trigger = value; }
        }

        /// <summary>
        /// Created eagerly so AxisPointer is non-null on a new tooltip; it is tagged
        /// isStructuredObject under "axisPointer", and the setter stores any value, null included.
        /// </summary>
        private TooTipAxisPointer _AxisPointer = new TooTipAxisPointer();
        /// <summary>
        /// 坐标轴指示器配置项
        /// </summary>
		[Description("坐标轴指示器配置项")]
        [SerializationAttribute(true, SerializationType.isStructuredObject, "axisPointer")]
        public TooTipAxisPointer AxisPointer
        {
            get { return _AxisPointer; }
            set { _AxisPointer = value; }
        }
    }

    /// <summary>
    /// 坐标軸指示器配置
    /// </summary>
    public class TooTipAxisPointer : ISerialization
    {
        /// <summary>
        /// Pointer type starts at notuse like the other enums and is written under the key "type".
        /// </summary>
        private AxisPointerType _Type = AxisPointerType.notuse;
        /// <summary>
        /// 指示器类型
        /// </summary>
		[Description("指示器类型")]
        [System.ComponentModel.DefaultValue(AxisPointerType.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "type")]
        public AxisPointerType Type
        {
            get { return _Type; }
            set { _Type = value; }
        }

        /// <summary>
        /// Written under "axis"; notuse is both its initial value and its DefaultValue.
        /// </summary>
        private AxisPointerAxis _Axis = AxisPointerAxis.notuse;
        /// <summary>
        /// 指示器的坐标轴
        /// </summary>
		[Description("指示器的坐标轴")]
        [System.ComponentModel.DefaultValue(AxisPointerAxis.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "axis")]
        public AxisPointerAxis Axis
        {
            get { return _Axis; }
            set { _Axis = value; }
        }
    }
}
