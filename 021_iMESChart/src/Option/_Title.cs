/*
 * Models a chart title and a typed list of extra titles. Title exposes text, text styles,
 * alignment, position, border, background and shadow settings, each tagged with an output key and
 * value kind, and turns them into a string through Structured and
 * Common.Dictionary2JavaScriptString. When MultiTitle holds entries, Serialization emits an array
 * with this title first and then every extra title in list order; otherwise it emits the single
 * object. TitleCollection keeps the extra titles on top of CollectionBase and is edited in the
 * designer through TitleCollectionEditor, with its contents rather than the property reference
 * written to designer code.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Web;
using iMESChart.Design;

namespace iMESChart.Option
{
    /// <summary>
    /// 標題
    /// </summary>
    public class Title : ISerialization
    {

        /// <summary>
        /// Three-state flag; null is both the initial value and the DefaultValue, so an untouched
        /// flag is not written to designer code.
        /// </summary>
        private bool? _Show = null;
        /// <summary>
        /// 是否显示标题组件
        /// </summary>
		[Description("是否显示标题组件")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            get { return _Show; }
            set { _Show = value; }
        }

        /// <summary>
        /// Empty string equals DefaultValue(""), so a title with no text set counts as default in
        /// the designer.
        /// </summary>
        private string _Text = "";
        /// <summary>
        /// 主标题文本，支持使用 \n 换行
        /// </summary>
		[Description("主标题文本，支持使用 \n 换行")]
        [System.ComponentModel.DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "text")]
        public string Text
        {
            get { return _Text; }
            set { _Text = value; }
        }

        /// <summary>
        /// Created eagerly so TextStyle is non-null on a new title; the setter itself stores
        /// whatever it is given, null included.
        /// </summary>
        private TextStyle _TextStyle = new TextStyle();
        /// <summary>
        /// 文字样式
        /// </summary>
		[Description("文字样式")]
        [SerializationAttribute(true, SerializationType.isStructuredObject, "textStyle")]
        public TextStyle TextStyle
        {
            get { return _TextStyle; }
            set { _TextStyle = value; }
        }

        /// <summary>
        /// Same empty-string default as Text, written under the key "subtext".
        /// </summary>
        private string _SubText = "";
        /// <summary>
        /// 副标题文本，支持使用 \n 换行
        /// </summary>
		[Description("副标题文本，支持使用 \n 换行")]
        [System.ComponentModel.DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "subtext")]
        public string SubText
        {
            get { return _SubText; }
            set { _SubText = value; }
        }

        /// <summary>
        /// A separate style object from TextStyle, written under "subtextStyle" and also created
        /// eagerly.
        /// </summary>
        private SubTextStyle _SubTextStyle = new SubTextStyle();
        /// <summary>
        /// 副标题文字样式
        /// </summary>
		[Description("副标题文字样式")]
        [SerializationAttribute(true, SerializationType.isStructuredObject, "subtextStyle")]
        public SubTextStyle SubTextStyle
        {
            get { return _SubTextStyle; }
            set { _SubTextStyle = value; }
        }

        /// <summary>
        /// Enum starting at notuse, which equals its DefaultValue, so alignment counts as default
        /// until chosen.
        /// </summary>
        private TextAlign _TextAlign = TextAlign.notuse;
        /// <summary>
        /// 整体（包括 text 和 subtext）的水平对齐
        /// </summary>
		[Description("整体（包括 text 和 subtext）的水平对齐")]
        [System.ComponentModel.DefaultValue(Option.TextAlign.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "textAlign")]
        public TextAlign TextAlign
        {
            get { return _TextAlign; }
            set { _TextAlign = value; }
        }

        /// <summary>
        /// Same notuse default pattern as TextAlign, under the key "textVerticalAlign".
        /// </summary>
        private TextVerticalAlign _TextVerticalAlign = TextVerticalAlign.notuse;
        /// <summary>
        /// 整体（包括 text 和 subtext）的垂直对齐
        /// </summary>
		[Description("整体（包括 text 和 subtext）的垂直对齐")]
        [System.ComponentModel.DefaultValue(Option.TextVerticalAlign.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "textVerticalAlign")]
        public TextVerticalAlign TextVerticalAlign
        {
            get { return _TextVerticalAlign; }
            set { _TextVerticalAlign = value; }
        }

        /// <summary>
        /// 所有图形的 zlevel 值。
        /// </summary>
		[Description("所有图形的 zlevel 值。")]
        [System.ComponentModel.DefaultValue(int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber, "zlevel")]
        public int Zlevel { get; set; } = int.MinValue;

        /// <summary>
        /// -1 is the initial value and the DefaultValue for each side distance (Left, Top, Right,
        /// Bottom), unlike the int.MinValue used for the border and shadow numbers.
        /// </summary>
        private double _Left = -1;
        /// <summary>
        /// 离容器左侧的距离,如果设定LeftType会以LeftType为主
        /// </summary>
		[Description("离容器左侧的距离,如果设定LeftType会以LeftType为主")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "left")]
        public double Left
        {
            get { return _Left; }
            set { _Left = value; }
        }

        /// <summary>
        /// Shares the output key "left" with Left, so the two feed one entry; keep the keys
        /// identical if either is renamed.
        /// </summary>
        private LeftType _LeftType = LeftType.notuse;
        /// <summary>
        /// 离容器左侧的距离
        /// </summary>
		[Description("离容器左侧的距离")]
        [System.ComponentModel.DefaultValue(Option.LeftType.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "left")]
        public LeftType LeftType
        {
            get { return _LeftType; }
            set { _LeftType = value; }
        }

        /// <summary>
        /// Same -1 default as Left, tagged boundary under "top".
        /// </summary>
        private double _Top = -1;
        /// <summary>
        /// 离容器上侧的距离,如果设定TopType会以TopType为主
        /// </summary>
		[Description("离容器上侧的距离,如果设定TopType会以TopType为主")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "top")]
        public double Top
        {
            get { return _Top; }
            set { _Top = value; }
        }

        /// <summary>
        /// Pairs with Top under the shared key "top" just as LeftType pairs with Left.
        /// </summary>
        private TopType _TopType = TopType.notuse;
        /// <summary>
        /// 离容器左侧的距离
        /// </summary>
		[Description("离容器左侧的距离")]
        [System.ComponentModel.DefaultValue(Option.TopType.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "top")]
        public TopType TopType
        {
            get { return _TopType; }
            set { _TopType = value; }
        }

        /// <summary>
        /// Unlike Left and Top, Right has no enum companion; only the -1 number default applies.
        /// </summary>
        private double _Right = -1;
        /// <summary>
        /// 离容器右侧的距离
        /// </summary>
		[Description("离容器右侧的距离")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "right")]
        public double Right
        {
            get { return _Right; }
            set { _Right = value; }
        }

        /// <summary>
        /// Same -1 default and boundary tag as Right, under "bottom".
        /// </summary>
        private double _Bottom = -1;
        /// <summary>
        /// 离容器下侧的距离
        /// </summary>
		[Description("离容器下侧的距离")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "bottom")]
        public double Bottom
        {
            get { return _Bottom; }
            set { _Bottom = value; }
        }

        /// <summary>
        /// Nullable color starting at null, which equals DefaultValue(null), so an unset background
        /// is not written to designer code.
        /// </summary>
        private Color? _BackgroundColor = null;
        /// <summary>
        /// 标题背景色
        /// </summary>
		[Description("标题背景色")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.color_argb, "backgroundColor")]
        public Color? BackgroundColor
        {
            get { return _BackgroundColor; }
            set { _BackgroundColor = value; }
        }

        /// <summary>
        /// Same null-default color pattern as BackgroundColor.
        /// </summary>
        private Color? _BorderColor = null;
        /// <summary>
        /// 标题的边框颜色
        /// </summary>
		[Description("标题的边框颜色")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.color_argb, "borderColor")]
        public Color? BorderColor
        {
            get { return _BorderColor; }
            set { _BorderColor = value; }
        }

        /// <summary>
        /// int.MinValue held in a double; the DefaultValue casts it to double so the designer
        /// compares values of the same type and sees the untouched width as default.
        /// </summary>
        private double _BorderWidth = int.MinValue;
        /// <summary>
        /// 标题的边框线宽
        /// </summary>
		[Description("标题的边框线宽")]
        [System.ComponentModel.DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber_Positive, "borderWidth")]
        public double BorderWidth
        {
            get { return _BorderWidth; }
            set { _BorderWidth = value; }
        }
        /// <summary>
        /// An int rather than a double like BorderWidth, so its DefaultValue uses int.MinValue
        /// without a cast.
        /// </summary>
        private int _BorderRadius = int.MinValue;
        /// <summary>
        /// 圆角半径，单位px
        /// </summary>
        [Description("圆角半径，单位px")]
        [System.ComponentModel.DefaultValue(int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber_Positive, "borderRadius")]
        public int BorderRadius
        {
            get { return _BorderRadius; }
            set { _BorderRadius = value; }
        }

        /// <summary>
        /// Tagged isNumber_Positive like BorderWidth, with the same double int.MinValue default.
        /// </summary>
        private double _ShadowBlur = int.MinValue;
        /// <summary>
        /// 图形阴影的模糊大小。该属性配合 shadowColor,shadowOffsetX, shadowOffsetY 一起设置图形的阴影效果
        /// </summary>
		[Description("图形阴影的模糊大小。该属性配合 shadowColor,shadowOffsetX, shadowOffsetY 一起设置图形的阴影效果")]
        [System.ComponentModel.DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber_Positive, "shadowBlur")]
        public double ShadowBlur
        {
            get { return _ShadowBlur; }
            set { _ShadowBlur = value; }
        }

        /// <summary>
        /// Null-default color like BackgroundColor, under "shadowColor".
        /// </summary>
        private Color? _ShadowColor = null;
        /// <summary>
        /// 阴影颜色。支持的格式同color
        /// </summary>
		[Description("阴影颜色。支持的格式同color")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.color_argb, "shadowColor")]
        public Color? ShadowColor
        {
            get { return _ShadowColor; }
            set { _ShadowColor = value; }
        }

        /// <summary>
        /// Tagged isNumber rather than the isNumber_Positive used for blur and border width.
        /// </summary>
        private double _ShadowOffsetX = int.MinValue;
        /// <summary>
        /// 阴影水平方向上的偏移距离
        /// </summary>
		[Description("阴影水平方向上的偏移距离")]
        [System.ComponentModel.DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber, "shadowOffsetX")]
        public double ShadowOffsetX
        {
            get { return _ShadowOffsetX; }
            set { _ShadowOffsetX = value; }
        }

        /// <summary>
        /// Same isNumber tag and int.MinValue default as ShadowOffsetX.
        /// </summary>
        private double _ShadowOffsetY = int.MinValue;
        /// <summary>
        /// 阴影垂直方向上的偏移距离
        /// </summary>
		[Description("阴影垂直方向上的偏移距离")]
        [System.ComponentModel.DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber, "shadowOffsetY")]
        public double ShadowOffsetY
        {
            get { return _ShadowOffsetY; }
            set { _ShadowOffsetY = value; }
        }

        /// <summary>
        /// 多標題
        /// </summary>
        [Description("多標題")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(TitleCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public TitleCollection MultiTitle { get; private set; }=new TitleCollection();

        /// <summary>
        /// Example: a main title plus two entries in MultiTitle gives "[main,first,second]", each
        /// part produced by Dictionary2JavaScriptString; with an empty MultiTitle the result is the
        /// main object string alone, with no brackets.
        /// </summary>
        public override string Serialization(Dictionary<string, object> setting)
        {
            string listJSON = "";
            // Dictionary2JavaScriptString fills listJSON through the ref parameter; the same true
            // argument is passed for every title.
            Common.Dictionary2JavaScriptString(Structured(setting), ref listJSON, true);

            // Count > 0 decides the output shape: an array with the extras, or the bare object
            // without them.
            if (MultiTitle!=null && MultiTitle.Count>0 )
            {
                foreach (Title item in MultiTitle)
                {
                    var itemjson = "";
                    // Only item.Structured is called, so an entry's own MultiTitle is not expanded
                    // by this loop; the same setting dictionary is reused for each entry.
                    Common.Dictionary2JavaScriptString(item.Structured(setting), ref itemjson, true);
                    // The comma goes before each entry, so the main title stays first and no
                    // trailing comma is left.
                    listJSON += "," + itemjson;
                }
                // Brackets are added only once all entries are joined.
                listJSON = "[" + listJSON + "]";
            }
            return listJSON;
        }
    }

    /// <summary>
    /// Typed list of Title objects over CollectionBase's inner list, with typed indexer, add,
    /// insert, remove, index lookup and copy.
    /// </summary>
    public sealed class TitleCollection : System.Collections.CollectionBase
    {
        /// <summary>
        /// Read-only indexer; the as-cast yields null for a non-Title element, and an out-of-range
        /// index throws from the inner list.
        /// </summary>
        public Title this[int index]
        {
            get { return List[index] as Title; }
        }

        /// <summary>
        /// Returns the new element's index, or -1 when value is null or the inner Add throws.
        /// Example: adding to an empty collection returns 0, and the next add returns 1.
        /// </summary>
        public int Add(Title value)
        {
            if (value != null)
            {
              
                // Any exception during the add is caught and reported as -1, so callers must check
                // the return value rather than expect a throw.
                try
                {
                    List.Add(value);
                    return (List.Count - 1);
                }
                catch (Exception)
                {
                    return -1;
                }
            }
            else
            {
                return -1;
            }
        }

        /// <summary>
        /// Returns the position of value, or -1 when it is not in the list.
        /// </summary>
        public int IndexOf(Title value)
        {
            return (List.IndexOf(value));
        }

        /// <summary>
        /// Passes index and value straight to the inner list; index may range from 0 to Count,
        /// where Count appends at the end.
        /// </summary>
        public void Insert(int index, Title value)
        {
            List.Insert(index, value);
        }

        /// <summary>
        /// Removes value from the inner list; nothing is returned to tell whether it was present.
        /// </summary>
        public void Remove(Title value)
        {
            List.Remove(value);
        }

        /// <summary>
        /// Copies the current elements into a new List&lt;Title&gt; in order; the new list is
        /// separate, but it holds the same Title references, so edits to an element show in both.
        /// </summary>
        public List<Title> ToList()
        {
            List<Title> tmp = new List<Title>();
            foreach (var item in List)
            {
                tmp.Add(item as Title);
            }
            return tmp;
        }
    }
}
