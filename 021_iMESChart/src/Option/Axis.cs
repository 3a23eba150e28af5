/*
 * Defines the option objects for a chart axis and its parts (line, ticks, labels, category data),
 * plus item style and label-line settings, as property bags with no logic of their own. Each
 * property carries a Description shown in the property grid, a DefaultValue the designer compares
 * against, and a Serialization attribute with a value-kind tag and a camel-case name. Unset values
 * are marked by null for nullable types, int.MinValue for most numbers, notuse for enums and an
 * empty string for text. Nested style objects are created with their owner, so their getters
 * return an instance unless a caller assigns null.
 */
using iMESChart.Option;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Design;
using iMESChart.Drawing;

namespace iMESChart.Option
{
    /// <summary>
    /// Holds one axis's settings; the scalar options keep their private fields in one block after
    /// the properties, while Silent and the sub-objects keep their fields next to their own
    /// properties.
    /// </summary>
    public class Axis : ISerialization
    {
        #region 属性
        /// <summary>
        /// Three states: null leaves the option unset, while true and false set it explicitly; null
        /// also equals the DefaultValue, so the designer treats an untouched value as unchanged.
        /// </summary>
        [Description("是否显示坐标轴")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get => _Show;
            set => _Show = value;
        }
        /// <summary>
        /// int.MinValue marks no grid chosen; it lies far below any real index, so it cannot be
        /// mistaken for index 0, the first grid.
        /// </summary>
        [Description("坐标轴所在的 grid 的索引，默认位于第一个 grid")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "gridIndex")]
        public int GridIndex
        {
            get => _GridIndex;
            set => _GridIndex = value;
        }
        [Description("在多个 y 轴为数值轴的时候，可以开启该配置项自动对齐刻度。只对'value'和'log'类型的轴有效。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "alignTicks")]
        public bool? AlignTicks
        {
            get => _AlignTicks;
            set => _AlignTicks = value;
        }
        /// <summary>
        /// AxisPosition.notuse is the unset member; the DefaultValue attribute must name the same
        /// member, or the designer flags an untouched axis as changed.
        /// </summary>
        [Description("坐标轴的位置")]
        [DefaultValue(AxisPosition.notuse)]
        [Serialization(true, SerializationType.isEnum, "position")]
        public AxisPosition Position
        {
            get => _Position;
            set => _Position = value;
        }
        [Description("坐标轴相对于默认位置的偏移")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "offset")]
        public int Offset
        {
            get => _Offset;
            set => _Offset = value;
        }
        [Description("坐标轴类型")]
        [DefaultValue(AxisType.notuse)]
        [Serialization(true, SerializationType.isEnum, "type")]
        public AxisType Type
        {
            get => _Type;
            set => _Type = value;
        }
        [Description("坐标轴名称")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "name")]
        public string Name
        {
            get => _Name;
            set => _Name = value;
        }
        [Description("坐标轴名称显示位置")]
        [DefaultValue(AxisNameLocation.notuse)]
        [Serialization(true, SerializationType.isEnum, "nameLocation")]
        public AxisNameLocation NameLocation
        {
            get => _NameLocation;
            set => _NameLocation = value;
        }
        /// <summary>
        /// No DefaultValue for this object-valued option; the instance comes from _NameTextStyle,
        /// so reading it yields an object ready to fill in.
        /// </summary>
        [Description("坐标轴名称的文字样式")]
        [Serialization(true, SerializationType.isStructuredObject, "nameTextStyle")]
        public TextStyle_Ext2 NameTextStyle
        {
            get => _NameTextStyle;
            set => _NameTextStyle = value;
        }
        [Description("坐标轴名称与轴线之间的距离")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "nameGap")]
        public int NameGap
        {
            get => _NameGap;
            set => _NameGap = value;
        }
        /// <summary>
        /// The cast makes the default a boxed double; a boxed int would never equal the property's
        /// double value, so the designer would see it as changed.
        /// </summary>
        [Description("坐标轴名字旋转，角度值")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "nameRotate")]
        public double NameRotate
        {
            get => _NameRotate;
            set => _NameRotate = value;
        }
        [Description("是否是反向坐标轴")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "inverse")]
        public bool? Inverse
        {
            get => _Inverse;
            set => _Inverse = value;
        }
        [Description("坐标轴两边留白策略,类目轴中 boundaryGap 可以配置为 true 和 false。true时候刻度只是作为分隔线，标签和数据点都会在两个刻度之间的带(band)中间。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "boundaryGap")]
        public bool? BoundaryGap
        {
            get => _BoundaryGap;
            set => _BoundaryGap = value;
        }
        /// <summary>
        /// -2147483648.0 marks an unset minimum, so that exact number cannot serve as a real bound;
        /// Min and Max are unset independently.
        /// </summary>
        [Description("坐标轴刻度最小值")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "min")]
        public double Min
        {
            get => _Min;
            set => _Min = value;
        }
        [Description("坐标轴刻度最大值")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "max")]
        public double Max
        {
            get => _Max;
            set => _Max = value;
        }
        [Description("只在数值轴中（type: 'value'）有效。是否是脱离 0 值比例。设置成 true 后坐标刻度不会强制包含零刻度。在双数值轴的散点图中比较有用。在设置 min 和 max 之后该配置项无效")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "scale")]
        public bool? Scale
        {
            get => _Scale;
            set => _Scale = value;
        }
        [Description("自动计算的坐标轴最小间隔大小")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "minInterval")]
        public double MinInterval
        {
            get => _MinInterval;
            set => _MinInterval = value;
        }
        [Description("自动计算的坐标轴最大间隔大小")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "maxInterval")]
        public double MaxInterval
        {
            get => _MaxInterval;
            set => _MaxInterval = value;
        }

        /// <summary>
        /// Unlike MinInterval and MaxInterval this option is an int, so a fractional forced
        /// interval cannot be set here.
        /// </summary>
        [Description("强制设置坐标轴分割间隔")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "interval")]
        public int Interval
        {
            get => _Interval;
            set => _Interval = value;
        }
        /// <summary>
        /// An auto-property with an inline initializer instead of a separate field, using the same
        /// int.MinValue marker.
        /// </summary>
        [Description("座標轴所有图形的 zlevel 值。")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "zlevel")]
        public int Zlevel { get; set; } = int.MinValue;
        /// <summary>
        /// The backing fields start at the values the DefaultValue attributes declare; changing one
        /// without the other makes the designer see a freshly created axis as modified.
        /// </summary>
        private bool? _Show = null;
        private int _GridIndex = int.MinValue;
        private bool? _AlignTicks = null;
        private AxisPosition _Position = AxisPosition.notuse;
        private int _Offset = int.MinValue;
        private AxisType _Type = AxisType.notuse;
        private string _Name = "";
        private AxisNameLocation _NameLocation = AxisNameLocation.notuse;
        private TextStyle_Ext2 _NameTextStyle = new TextStyle_Ext2();
        private int _NameGap = int.MinValue;
        /// <summary>
        /// The int initializer converts implicitly to -2147483648.0, the same value the attribute
        /// gets from its (double) cast.
        /// </summary>
        private double _NameRotate = int.MinValue;
        private bool? _Inverse = null;
        private bool? _BoundaryGap = null;
        private double _Min = int.MinValue;
        private double _Max = int.MinValue;
        private bool? _Scale = null;
        private double _MinInterval = int.MinValue;
        private double _MaxInterval = int.MinValue;
        private int _Interval = int.MinValue;

        [Description("是否不响应和触发鼠标事件，默认为 false，即响应和触发鼠标事件。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "silent")]
        public bool? Silent
        {
            get => _Silent;
            set => _Silent = value;
        }
        /// <summary>
        /// Hidden from debugger windows, so the value appears only once, through Silent.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? _Silent = null;

        /// <summary>
        /// Like the other sub-objects below, this is created with the axis, so AxisLine, AxisTick,
        /// AxisLabel and SplitLine start out non-null.
        /// </summary>
        AxisLine _AxisLine = new AxisLine();
        [Description("坐标轴轴线相关设置")]
        [Serialization(true, SerializationType.isStructuredObject, "axisLine")]
        public AxisLine AxisLine 
        { 
            get => _AxisLine; 
            set => _AxisLine = value; 
        }

        AxisTick _AxisTick = new AxisTick();
        [Description("坐标轴刻度相关设置")]
        [Serialization(true, SerializationType.isStructuredObject, "axisTick")]
        public AxisTick AxisTick
        {
            get => _AxisTick;
            set => _AxisTick = value;
        }
        AxisLabel _AxisLabel = new AxisLabel();
        [Description("坐标轴刻度标签的相关设置")]
        [Serialization(true, SerializationType.isStructuredObject, "axisLabel")]
        public AxisLabel AxisLabel
        {
            get => _AxisLabel;
            set => _AxisLabel = value;
        }
        SplitLine _SplitLine = new SplitLine();
        [Description("坐标轴刻度标签的相关设置")]
        [Serialization(true, SerializationType.isStructuredObject_UseShow, "splitLine")]
        public SplitLine SplitLine
        {
            get => _SplitLine;
            set => _SplitLine = value;
        }
        /// <summary>
        /// Starts empty and can be replaced only from inside this class, because the setter is
        /// private.
        /// </summary>
        AxisDataCollection _Data = new AxisDataCollection();
        /// <summary>
        /// With Content visibility the designer writes the collection's items into the existing
        /// instance instead of assigning a new one, which the private setter would not allow; the
        /// Editor attribute opens AxisDataCollectionEditor for the list in the property grid.
        /// </summary>
        [Description("类目数据，在类目轴（type: 'category'）中有效。如果没有设置 type，但是设置了 axis.data，则认为 type 是 'category'。如果设置了 type 是 'category'，但没有设置 axis.data，则 axis.data 的内容会自动从 series.data 中获取，这会比较方便。不过注意，axis.data 指明的是 'category' 轴的取值范围。如果不指定而是从 series.data 中获取，那么只能获取到 series.data 中出现的值。比如说，假如 series.data 为空时，就什么也获取不到")]
        [Editor(typeof(iMESChart.Design.AxisDataCollectionEditor), typeof(UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Serialization(true, SerializationType.isList, "data")]
        public AxisDataCollection Data
        {
            get => _Data;
            private set => _Data = value;
        }
        #endregion
    }

    #region AxisData
    /// <summary>
    /// One category entry: its text plus a style for that single label.
    /// </summary>
    public class AxisData : ISerialization
    {
        #region 属性
        [Description("单个类目名称")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString, "value")]
        public string Value
        {
            get => _Value;
            set => _Value = value;
        }
        [Description("类目标签的文字样式")]
        [Serialization(true, SerializationType.isStructuredObject, "textStyle")]
        public TextStyle_Ext2 TextStyle
        {
            get => _TextStyle;
            set => _TextStyle = value;
        }
        #endregion
        #region 私有字段
        /// <summary>
        /// Value starts as an empty string and TextStyle as a fresh object, matching the pattern in
        /// Axis.
        /// </summary>
        private string _Value = "";
        private TextStyle_Ext2 _TextStyle = new TextStyle_Ext2();
        #endregion
    }

    /// <summary>
    /// Typed list behind Axis.Data, with the same rules as the other CollectionBase wrappers: -1 on
    /// a refused add, and ArgumentException when removing an absent item.
    /// </summary>
    public sealed class AxisDataCollection : CollectionBase
    {
        public AxisData this[int index]
        {
            get { return List[index] as AxisData; }
        }

        /// <summary>
        /// 向集合添加一项。
        /// </summary>
        /// <param name="value"></param>
        /// <returns>追加的结果必须能证明添加成功||失败,添加成功返回：集合新项的索引(>=0)</returns>
        public int Add(AxisData value)
        {
            try
            {
                List.Add(value);
                // The new entry is last, so its index is Count - 1: a third entry returns 2.
                return List.Count - 1;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public int IndexOf(AxisData value)
        {
            return List.IndexOf(value);
        }

        public void Insert(int index, AxisData value)
        {
            List.Insert(index, value);
        }

        public void Remove(AxisData value)
        {
            List.Remove(value);
        }

        public List<AxisData> ToList()
        {
            List<AxisData> list = new List<AxisData>();
            // Entries of another type, added through the base's IList, become null in the copy.
            foreach (object item in List)
                list.Add(item as AxisData);

            return list;
        }
    }
    #endregion

    #region AxisLabel
    /// <summary>
    /// Inherits the text style options from TextStyle_Ext and adds visibility and the gap to the
    /// axis line.
    /// </summary>
    public class AxisLabel : TextStyle_Ext
    {
        #region 属性
        //下面这个属性并不是真正意义上的字体样式。他只是一个字体标签的应用
        [Description("是否显示刻度标签")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get => _Show;
            set => _Show = value;
        }
        /// <summary>
        /// The default is the real distance 8 rather than a marker, and the DefaultValue attribute
        /// repeats it; change both together.
        /// </summary>
        [Description("刻度标签与轴线之间的距离。")]
        [DefaultValue(8)]
        [Serialization(true, SerializationType.isNumber_Positive, "margin")]
        public int Margin
        {
            get => _Margin;
            set => _Margin = value;
        }
        #endregion
        #region 私有字段
        private bool? _Show = null;
        private int _Margin = 8;
        #endregion
    }
    #endregion

    #region AxisLine
    /// <summary>
    /// Settings for the axis line itself: visibility, placement on another axis's zero, end symbols
    /// and line style.
    /// </summary>
    public class AxisLine : ISerialization
    {
        [Description("是否显示坐标轴轴线")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get => _Show;
            set => _Show = value;
        }
        [Description("X 轴或者 Y 轴的轴线是否在另一个轴的 0 刻度上，只有在另一个轴为数值轴且包含 0 刻度时有效")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "onZero")]
        public bool? OnZero
        {
            get => _OnZero;
            set => _OnZero = value;
        }
        /// <summary>
        /// int.MinValue leaves the choice unset; a real axis index is 0 or more, so the two cannot
        /// collide.
        /// </summary>
        [Description("当有双轴时，可以用这个属性手动指定，在哪个轴的 0 刻度上")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "onZeroAxisIndex")]
        public int OnZeroAxisIndex
        {
            get => _OnZeroAxisIndex;
            set => _OnZeroAxisIndex = value;
        }
        /// <summary>
        /// Holds a Symbols object created with the AxisLine; it has no DefaultValue and is tagged
        /// isSerializationObject rather than isStructuredObject.
        /// </summary>
        [Description("轴线两边的箭头。可以是字符串，表示两端使用同样的箭头；或者长度为 2 的字符串数组，分别表示两端的箭头。默认不显示箭头，即 'none'")]
        [Serialization(true, SerializationType.isSerializationObject, "symbol")]
        public Symbols Symbol
        {
            get => _Symbol;
            set => _Symbol = value;
        }
        /// <summary>
        /// null means no size is given; a set SizeF carries width and then height, in the order the
        /// description gives.
        /// </summary>
        [Description("轴线两边的箭头的大小，第一个数字表示宽度（垂直坐标轴方向），第二个数字表示高度（平行坐标轴方向）")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isSizeF, "symbolSize")]
        public SizeF? SymbolSize
        {
            get => _SymbolSize;
            set => _SymbolSize = value;
        }
        /// <summary>
        /// Point is a struct, so there is no null state; Point.Empty, (0, 0), is the starting value
        /// and no DefaultValue attribute is declared.
        /// </summary>
        [Description("轴线两边的箭头的偏移，如果是数组，第一个数字表示起始箭头的偏移，第二个数字表示末端箭头的偏移；如果是数字，表示这两个箭头使用同样的偏移")]
        [Serialization(true, SerializationType.isPoint, "symbolOffset")]
        public Point SymbolOffset
        {
            get => _SymbolOffset;
            set => _SymbolOffset = value;
        }
        [Description("坐标轴线样式设置")]
        [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle
        {
            get => _LineStyle;
            set => _LineStyle = value;
        }

        #region 私有字段
        private bool? _Show = null;
        private bool? _OnZero = null;
        private int _OnZeroAxisIndex = int.MinValue;
        private Symbols _Symbol = new Symbols();
        private SizeF? _SymbolSize = null;
        private Point _SymbolOffset = Point.Empty;
        LineStyle _LineStyle = new LineStyle();
        #endregion
    }
    #endregion

    #region AxisTick
    //刻度线（ticks）。刻度线（大台阶）是与轴线垂直相交的短线。
    public class AxisTick : ISerialization
    {
        #region 属性
        [Description("是否显示坐标轴刻度")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get => _Show;
            set => _Show = value;
        }
        [Description("类目轴中在 boundaryGap 为 true 的时候有效，可以保证刻度线和标签对齐")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "alignWithLabel")]
        public bool? AlignWithLabel
        {
            get => _AlignWithLabel;
            set => _AlignWithLabel = value;
        }
        /// <summary>
        /// 0 is a meaningful setting per the description (show every label), so only the negative
        /// marker int.MinValue can mean unset.
        /// </summary>
        [Description("坐标轴刻度的显示间隔，在类目轴中有效。默认同 axisLabel.interval 一样。默认会采用标签不重叠的策略间隔显示标签。可以设置成 0 强制显示所有标签。如果设置为 1，表示『隔一个标签显示一个标签』，如果值为 2，表示隔两个标签显示一个标签")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "interval")]
        public int Interval
        {
            get => _Interval;
            set => _Interval = value;
        }
        [Description("坐标轴刻度是否朝内，默认朝外")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "inside")]
        public bool? Inside
        {
            get => _Inside;
            set => _Inside = value;
        }
        /// <summary>
        /// Defaults to the real length 5, not a marker; the d suffix makes the attribute hold a
        /// double so it equals the property's value.
        /// </summary>
        [Description("坐标轴刻度的长度")]
        [DefaultValue(5d)]
        [Serialization(true, SerializationType.isNumber_Positive, "length")]
        public double Length
        {
            get => _Length;
            set => _Length = value;
        }
        [Description("刻度线的样式设置")]
        [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle
        {
            get => _LineStyle;
            set => _LineStyle = value;
        }
        #endregion
        #region 私有字段
        private bool? _Show = null;
        private bool? _AlignWithLabel = null;
        private int _Interval = int.MinValue;
        private bool? _Inside = null;
        private double _Length = 5;
        LineStyle _LineStyle = new LineStyle();
        #endregion
    }
    #endregion

    #region ItemStyle
    /// <summary>
    /// Fill, border, shadow and opacity settings for a drawn item; most options are auto-properties
    /// with initializers, while the three colours keep private backing fields.
    /// </summary>
    public class ItemStyle : ISerialization
    {
        /// <summary>
        /// null leaves the colour unset; a set Color includes its alpha channel, and the tag is
        /// color_argb.
        /// </summary>
        [Description("图形的颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "color")]
        public Color? Color
        {
            get => _Color;
            set => _Color = value;
        }
        [Description("图形的描边颜色。支持的颜色格式同 color")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "borderColor")]
        public Color? BorderColor
        {
            get => _BorderColor;
            set => _BorderColor = value;
        }
        [Description("当其值为 auto 时，如果系列有 borderWidth 取 2，如果系列没有 borderWidth 则取 0。当其值为 inehrit 时，始终取系列的 borderWidth")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderWidth")]
        public double BorderWidth { get; set; } = int.MinValue;
        [Description("描边类型")]
        [DefaultValue(BorderType.notuse)]
        [Serialization(true, SerializationType.isEnum, "borderType")]
        public BorderType BorderType { get; set; } = BorderType.notuse;
        [Description("用于设置虚线的偏移量，可搭配 borderType 指定 dash array 实现灵活的虚线效果")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderDashOffset")]
        public int BorderDashOffset { get; set; } = int.MinValue;
        [Description("用于指定线段末端的绘制方式")]
        [DefaultValue(Cap.notuse)]
        [Serialization(true, SerializationType.isEnum, "borderCap")]
        public Cap BorderCap { get; set; } = Cap.notuse;
        [Description("用于设置2个长度不为0的相连部分（线段，圆弧，曲线）如何连接在一起的属性（长度为0的变形部分，其指定的末端和控制点在同一位置，会被忽略）")]
        [DefaultValue(Join.notuse)]
        [Serialization(true, SerializationType.isEnum, "borderJoin")]
        public Join BorderJoin { get; set; } = Join.notuse;
        [Description("用于设置斜接面限制比例。只有当 borderJoin 为 miter 时， borderMiterLimit 才有效。默认值为 10。负数、0、Infinity 和 NaN 均会被忽略")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderMiterLimit")]
        public int BorderMiterLimit { get; set; } = int.MinValue;
        /// <summary>
        /// Each shadow option defaults to its own unset marker, so any one of them can be set
        /// without the others.
        /// </summary>
        [Description("图形阴影的模糊大小。该属性配合 shadowColor,shadowOffsetX, shadowOffsetY 一起设置图形的阴影效果")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "shadowBlur")]
        public double ShadowBlur { get; set; } = int.MinValue;
        [Description("阴影颜色。支持的格式同color")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "shadowColor")]
        public Color? ShadowColor
        {
            get => _ShadowColor;
            set => _ShadowColor = value;
        }
        /// <summary>
        /// Tagged isNumber rather than isNumber_Positive like ShadowBlur, so negative offsets fit
        /// its kind.
        /// </summary>
        [Description("阴影水平方向上的偏移距离")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetX")]
        public double ShadowOffsetX { get; set; } = int.MinValue;
        [Description("阴影垂直方向上的偏移距离")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetY")]
        public double ShadowOffsetY { get; set; } = int.MinValue;
        /// <summary>
        /// Real values run from 0 to 1 under the isNumber_0To1 tag; the marker int.MinValue lies
        /// far outside that range, so it cannot be confused with any real opacity, including 0,
        /// which hides the item.
        /// </summary>
        [Description("图形透明度。支持从 0 到 1 的数字，为 0 时不绘制该图形")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_0To1, "opacity")]
        public double Opacity { get; set; } = int.MinValue;
        [Description("圆角半径，单位px,部分Option不支援")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderRadius")]
        public double BorderRadius { get; set; } = int.MinValue;
        /// <summary>
        /// The colour fields are hidden from the debugger so each colour appears once, through its
        /// property.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Color? _Color = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Color? _BorderColor = null;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Color? _ShadowColor = null;
    }
    #endregion

    #region LabelLine
    /// <summary>
    /// Guide-line settings: a visibility flag and a line style created with the object.
    /// </summary>
    public class LabelLine : ISerialization
    {
        [Description("是否显示视觉引导线")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get => _Show;
            set => _Show = value;
        }

        /// <summary>
        /// The initializer gives each LabelLine its own LineStyle, so style changes on one label
        /// line do not reach another.
        /// </summary>
        [Description("线条样式")]
        [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle { get; set; } = new LineStyle();
        /// <summary>
        /// Hidden from debugger windows; Show is the only visible view of this value.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? _Show = null;
    }
    #endregion
}
