/*
 * Models a chart legend: position, orientation, item sizes and gaps, marker, line and text styles,
 * colors, border, shadow and the list of legend entries. Most properties are backed by private
 * fields whose initializers match their DefaultValue attributes. The nested style objects and the
 * data collection start as new instances, so they are never null on a fresh Legend.
 * LegendDataCollection is a typed wrapper over CollectionBase that holds LegendData items in order
 * for the designer's collection editor and the serializer.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;
using iMESChart.Design;

namespace iMESChart.Option
{
    public class Legend : ISerialization
    {
        private LegendType _Type = LegendType.notuse;
        [Description("图例的类型")]
        [DefaultValue(LegendType.notuse)]
        [Serialization(true, SerializationType.isEnum, "type")]
        public LegendType Type
        {
            get { return _Type; } set { _Type = value; }
        }

        private bool? _Show = null;
        [Description("是否显示图例组件")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get { return _Show; } set { _Show = value; }
        }

        [Description("所有图形的 zlevel 值。")]
        [DefaultValue(Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber, "zlevel")]
        public Int32 Zlevel { get; set; } = Int32.MinValue;

        /// <summary>
        /// Left shares the "left" key with LeftType below, and Top shares "top" with TopType; the
        /// descriptions say the enum form wins once set.
        /// </summary>
        private Double _Left = -1;
        [Description("离容器左侧的距离,如果设定LeftType会以LeftType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "left")]
        public Double Left
        {
            get { return _Left; } set { _Left = value; }
        }
        private LeftType _LeftType = LeftType.notuse;
        [Description("离容器左侧的距离")]
        [DefaultValue(LeftType.notuse)]
        [Serialization(true, SerializationType.isEnum, "left")]
        public LeftType LeftType
        {
            get { return _LeftType; } set { _LeftType = value; }
        }

        private Double _Top = -1;
        [Description("离容器上侧的距离,如果设定TopType会以TopType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "top")]
        public Double Top
        {
            get { return _Top; } set { _Top = value; }
        }
        private TopType _TopType = TopType.notuse;
        [Description("离容器左侧的距离")]
        [DefaultValue(TopType.notuse)]
        [Serialization(true, SerializationType.isEnum, "top")]
        public TopType TopType
        {
            get { return _TopType; } set { _TopType = value; }
        }

        private Double _Right = -1;
        [Description("离容器右侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "right")]
        public Double Right
        {
            get { return _Right; } set { _Right = value; }
        }

        private Double _Bottom = -1;
        [Description("离容器下侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "bottom")]
        public Double Bottom
        {
            get { return _Bottom; } set { _Bottom = value; }
        }

        private Orient _Orient = Orient.notuse;
        [Description("图例列表的布局朝向")]
        [DefaultValue(Orient.notuse)]
        [Serialization(true, SerializationType.isEnum, "orient")]
        public Orient Orient
        {
            get { return _Orient; } set { _Orient = value; }
        }


        /// <summary>
        /// ItemGap, ItemWidth and ItemHeight start at concrete sizes (10, 25, 14) rather than a
        /// sentinel. Their DefaultValue attributes use double literals (10d, 25d, 14d) so the
        /// designer's equality check against the double field succeeds.
        /// </summary>
        private double _ItemGap = 10;
        [Description("图例每项之间的间隔。横向布局时为水平间隔，纵向布局时为纵向间隔")]
        [DefaultValue(10d)]
        [Serialization(true, SerializationType.isNumber_Positive, "itemGap")]
        public double ItemGap
        {
            get { return _ItemGap; }
            set { _ItemGap = value; }
        }


        private double _ItemWidth = 25;
        [Description("图例标记的图形宽度")]
        [DefaultValue(25d)]
        [Serialization(true, SerializationType.isNumber_Positive, "itemWidth")]
        public double ItemWidth
        {
            get { return _ItemWidth; }
            set { _ItemWidth = value; }
        }

        private Double _ItemHeight = 14;
        [Description("图例标记的图形高度")]
        [DefaultValue(14d)]
        [Serialization(true, SerializationType.isNumber_Positive, "itemHeight")]
        public Double ItemHeight
        {
            get { return _ItemHeight; }
            set { _ItemHeight = value; }
        }

        /// <summary>
        /// The style objects are created eagerly, so code can set their members without a null
        /// check. These object properties declare no DefaultValue.
        /// </summary>
        private ItemStyle _ItemStyle = new ItemStyle();
        [Description("图例的图形样式")]
        [Serialization(true, SerializationType.isStructuredObject, "itemStyle")]
        public ItemStyle ItemStyle
        {
            get { return _ItemStyle; }
            set { _ItemStyle = value; }
        }

        private LineStyle _LineStyle = new LineStyle();
        [Description("图例图形中线的样式，用于诸如折线图图例横线的样式设置")]
        [Serialization(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle
        {
            get { return _LineStyle; }
            set { _LineStyle = value; }
        }

        /// @formatter ///
        [Description("用来格式化图例文本，支持字符串模板和回调函数两种形式。")]
        [DefaultValue("")]
        [Serialization(true, SerializationType.isString_Func, "formatter")]
        public String Formatter { get; set; } = "";

        /// @selectedMode ///
        private bool? _SelectedMode = null;
        [Description("图例选择的模式，控制是否可以通过点击图例改变系列的显示状态")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "selectedMode")]
        public bool? SelectedMode
        {
            get { return _SelectedMode; } set { _SelectedMode = value; }
        }

        /// @inactiveColor ///
        private Color? _InactiveColor = null;
        /// <summary>
        /// Nullable colors use null for no color, matching DefaultValue(null); the same holds for
        /// the background, border and shadow colors below.
        /// </summary>
        [Description("图例关闭时的颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "inactiveColor")]
        public Color? InactiveColor
        {
            get { return _InactiveColor; } set { _InactiveColor = value; }
        }
        /// @inactiveBorderColor ///
        private Color? _InactiveBorderColor = null;
        [Description("图例关闭时的描边颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "inactiveBorderColor")]
        public Color? InactiveBorderColor
        {
            get { return _InactiveBorderColor; } set { _InactiveBorderColor = value; }
        }

        private TextStyle_Ext _TextStyle = new TextStyle_Ext();
        [Description("图例的公用文本样式")]
        [Serialization(true, SerializationType.isStructuredObject, "textStyle")]
        public TextStyle_Ext TextStyle
        {
            get { return _TextStyle; } set { _TextStyle = value; }
        }

        /// <summary>
        /// With Content visibility the designer fills the existing collection item by item, so the
        /// setter can stay private. LegendDataCollectionEditor is the editor the property grid
        /// opens for it.
        /// </summary>
        private LegendDataCollection _Data = new LegendDataCollection();
        [Description("图例的数据数组。数组项通常为一个字符串，每一项代表一个系列的 name（如果是饼图，也可以是饼图单个数据的 name）。图例组件会自动根据对应系列的图形标记（symbol）来绘制自己的颜色和标记，特殊字符串 ''（空字符串）或者 '\n'（换行字符串）用于图例的换行。如果 data 没有被指定，会自动从当前系列中获取。多数系列会取自 series.name 或者 series.encode 的 seriesName 所指定的维度。如 饼图 and 漏斗图 等会取自 series.data 中的 name。如果要设置单独一项的样式，也可以把该项写成配置项对象。此时必须使用 name 属性对应表示系列的 name")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(LegendDataCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Serialization(true, SerializationType.isList, "data")]
        public LegendDataCollection Data
        {
            get { return _Data; }
            private set { _Data = value; }
        }

        private Color? _BackgroundColor = null;
        [Description("图例背景色，默认透明")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "backgroundColor")]
        public Color? BackgroundColor
        {
            get { return _BackgroundColor; } set { _BackgroundColor = value; }
        }

        private Color? _BorderColor = null;
        [Description("图例的边框颜色。支持的颜色格式同 backgroundColor")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "borderColor")]
        public Color? BorderColor
        {
            get { return _BorderColor; } set { _BorderColor = value; }
        }

        /// <summary>
        /// BorderWidth, ShadowBlur, ShadowOffsetX and ShadowOffsetY start at Int32.MinValue widened
        /// to double, with the DefaultValue attribute cast the same way so the two compare equal.
        /// BorderRadius stays an Int32 and uses an uncast attribute.
        /// </summary>
        private Double _BorderWidth = Int32.MinValue;
        [Description("图例的边框线宽")]
        [DefaultValue((double)Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderWidth")]
        public Double BorderWidth
        {
            get { return _BorderWidth; } set { _BorderWidth = value; }
        }

        private Int32 _BorderRadius = Int32.MinValue;
        [Description("圆角半径，单位px")]
        [DefaultValue(Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderRadius")]
        public Int32 BorderRadius
        {
            get { return _BorderRadius; } set { _BorderRadius = value; }
        }

        private Double _ShadowBlur = Int32.MinValue;
        [Description("图形阴影的模糊大小。该属性配合 shadowColor,shadowOffsetX, shadowOffsetY 一起设置图形的阴影效果")]
        [DefaultValue((double)Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "shadowBlur")]
        public double ShadowBlur
        {
            get { return _ShadowBlur; } set { _ShadowBlur = value; }
        }
        private Color? _ShadowColor = null;
        [Description("阴影颜色。支持的格式同color")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "shadowColor")]
        public Color? ShadowColor
        {
            get { return _ShadowColor; } set { _ShadowColor = value; }
        }

        /// <summary>
        /// Unlike blur and border width, the shadow offsets are tagged isNumber rather than
        /// isNumber_Positive.
        /// </summary>
        private Double _ShadowOffsetX = Int32.MinValue;
        [Description("阴影水平方向上的偏移距离")]
        [DefaultValue((double)Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetX")]
        public Double ShadowOffsetX
        {
            get { return _ShadowOffsetX; } set { _ShadowOffsetX = value; }
        }

        private Double _ShadowOffsetY = Int32.MinValue;
        [Description("阴影垂直方向上的偏移距离")]
        [DefaultValue((double)Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber, "shadowOffsetY")]
        public Double ShadowOffsetY
        {
            get { return _ShadowOffsetY; } set { _ShadowOffsetY = value; }
        }

        private Boolean? _Selector = null;
        [Description("图例组件中的选择器按钮，目前包括全选和反选两种功能。默认不显示，用户可手动开启，也可以手动配置每个按钮的标题")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "selector")]
        public Boolean? Selector
        {
            get { return _Selector; } set { _Selector = value; }
        }
    }
    #region @ LegendDataCollection
    /// <summary>
    /// The public methods take and return LegendData, while storage and validation stay in the List
    /// of the CollectionBase base class. CollectionBase validation rejects null, so no null entry
    /// can enter through these methods.
    /// </summary>
    public sealed class LegendDataCollection : System.Collections.CollectionBase
    {
        /// <summary>
        /// The indexer is read-only and casts with as, so an element that is not a LegendData
        /// (addable only through the untyped IList interface of CollectionBase) comes back as null.
        /// An index outside 0..Count-1 throws ArgumentOutOfRangeException.
        /// </summary>
        public LegendData this[int index] { get { return this.List[index] as LegendData; } }
        /// <summary>
        /// Returns the new item's position, for example 0 for the first item and 2 when two items
        /// are already held. If List.Add throws, such as ArgumentNullException for a null value,
        /// the exception is swallowed and -1 is returned.
        /// </summary>
        public int Add(LegendData value)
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
        /// <summary>
        /// LegendData does not override Equals, so the search matches by reference and returns -1
        /// when that exact instance is absent.
        /// </summary>
        public int IndexOf(LegendData value)
        {
            return this.List.IndexOf(value);
        }
        /// <summary>
        /// Unlike Add, Insert lets exceptions through: an index below 0 or above Count throws
        /// ArgumentOutOfRangeException, and an index equal to Count appends at the end.
        /// </summary>
        public void Insert(int index, LegendData value)
        {
            this.List.Insert(index, value);
        }
        /// <summary>
        /// Remove also matches by reference and, through CollectionBase, throws ArgumentException
        /// when the instance is not in the collection.
        /// </summary>
        public void Remove(LegendData value)
        {
            this.List.Remove(value);
        }
        /// <summary>
        /// Builds a new List holding the same LegendData references in the same order. Changing the
        /// returned list's membership leaves the collection untouched, while edits to the items
        /// themselves show in both.
        /// </summary>
        public List<LegendData> ToList()
        {
            List<LegendData> lStyle = new List<LegendData>();
            foreach (var i in this.List)
                lStyle.Add(i as LegendData);
            return lStyle;
        }
    }
    #endregion
}
