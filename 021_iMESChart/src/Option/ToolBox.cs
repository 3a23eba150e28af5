/*
 * Describes the chart's toolbox: visibility, icon layout and size, spacing, feature settings,
 * stacking level and position inside the container. Every property carries a
 * SerializationAttribute naming its output key and value kind, a Description for the property grid
 * and, for scalar values, a DefaultValue equal to its initial value. Unset numbers start at
 * int.MinValue or -1, enums at notuse and flags at null; keeping field initializer and
 * DefaultValue in step lets the designer treat untouched values as default. Left with LeftType and
 * Top with TopType each share a single output key.
 */
using System.ComponentModel;

namespace iMESChart.Option
{
    /// <summary>
    /// 工具欄設定
    /// </summary>
    public class ToolBox : ISerialization
    {
        /// <summary>
        /// Three-state flag starting at null, which is kept apart from an explicit true or false.
        /// </summary>
        private bool? _Show = null;
        /// <summary>
        /// 是否显示工具栏组件。
        /// </summary>
        /// <value><c>true</c> if show; otherwise, <c>false</c>.</value>
		[Description("是否显示工具栏组件。")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.isBool_Nul, "show")]
        public bool? Show
        {
            // Plain pass-through accessors with no validation; any bool? value, null included, is
            // stored as given.
            get { return _Show; }
            set { _Show = value; }
        }

        private bool? _ShowTitle = null;
        /// <summary>
        /// 是否在鼠标 hover 的时候显示每个工具 icon 的标题。
        /// </summary>
        /// <value><c>true</c> if show title; otherwise, <c>false</c>.</value>
		[Description("是否在鼠标 hover 的时候显示每个工具 icon 的标题。")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.isBool_Nul, "showTitle")]
        public bool? ShowTitle
        {
            get { return _ShowTitle; }
            set { _ShowTitle = value; }
        }

        /// <summary>
        /// Starts at notuse, matching its DefaultValue, so the orientation counts as default until
        /// chosen.
        /// </summary>
        private Orient _Orient = Orient.notuse;
        /// <summary>
        /// 工具栏 icon 的布局朝向。
        /// </summary>
        /// <value>The orient.</value>
		[Description("工具栏 icon 的布局朝向。")]
        [System.ComponentModel.DefaultValue(Option.Orient.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "orient")]
        public Orient Orient
        {
            get { return _Orient; }
            set { _Orient = value; }
        }

        /// <summary>
        /// int.MinValue in both field and DefaultValue marks an unset size; the attribute tags it
        /// isNumber_Positive, unlike the isNumber on Zlevel.
        /// </summary>
        private int _ItemSize = int.MinValue;

        /// <summary>
        /// 工具栏 icon 的大小。
        /// </summary>
        /// <value>The size of the item.</value>
		[Description("工具栏 icon 的大小。")]
        [System.ComponentModel.DefaultValue(int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber_Positive, "itemSize")]
        public int ItemSize
        {
            // No range check here; any int, negative ones included, is stored as given.
            get { return _ItemSize; }
            set { _ItemSize = value; }
        }

        /// <summary>
        /// Backs the lower-case itemGap property and uses the same int.MinValue marker as ItemSize.
        /// </summary>
        private int _ItemGap = int.MinValue;
        /// <summary>
        /// 工具栏 icon 每项之间的间隔。横向布局时为水平间隔，纵向布局时为纵向间隔。
        /// </summary>
        /// <value>The item gap.</value>
		[Description("工具栏 icon 每项之间的间隔。横向布局时为水平间隔，纵向布局时为纵向间隔。")]
        [System.ComponentModel.DefaultValue(int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber_Positive, "itemGap")]
        public int itemGap
        {
            get { return _ItemGap; }
            set { _ItemGap = value; }
        }

        /// <summary>
        /// 各工具配置项
        /// </summary>
        /// <value>The feature.</value>
		[Description("各工具配置项")]
        [SerializationAttribute(true, SerializationType.isStructuredObject, "feature")]
        public ToolFeature Feature { get; set; } = new ToolFeature();
        /// <summary>
        /// 所有图形的 zlevel 值。
        /// </summary>
        /// <value>The zlevel.</value>
		[Description("所有图形的 zlevel 值。")]
        [System.ComponentModel.DefaultValue(int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber, "zlevel")]
        public int Zlevel { get; set; } = int.MinValue;

        /// <summary>
        /// 离容器左侧的距离,如果设定LeftType會已LeftType為主
        /// </summary>
        /// <value>The left.</value>
		[Description("离容器左侧的距离,如果设定LeftType会以LeftType为主")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "left")]
        public double Left { get; set; } = -1;

        /// <summary>
        /// LeftType writes under the same key "left" as the numeric Left property, so both feed one
        /// output entry; renaming either key would split them.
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
            // Any enum value is accepted, including notuse to go back to the default state.
            get { return _LeftType; }
            set { _LeftType = value; }
        }

        /// <summary>
        /// 离容器上侧的距离,如果设定TopType会以TopType为主
        /// </summary>
		[Description("离容器上侧的距离,如果设定TopType会以TopType为主")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "top")]
        public double Top { get; set; } = -1;

        /// <summary>
        /// Pairs with Top under the shared key "top" in the same way LeftType pairs with Left.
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
        /// 离容器右侧的距离
        /// </summary>
		[Description("离容器右侧的距离")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "right")]
        public double Right { get; set; } = -1;

        /// <summary>
        /// 离容器下侧的距离
        /// </summary>
		[Description("离容器下侧的距离")]
        [System.ComponentModel.DefaultValue(-1.0)]
        [SerializationAttribute(true, SerializationType.boundary, "bottom")]
        public double Bottom { get; set; } = -1;
    }
}
