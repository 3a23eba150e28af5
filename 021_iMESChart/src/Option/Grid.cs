/*
 * Holds the settings of a rectangular grid component as attribute-tagged properties for the
 * serializer: layer order, visibility, edge distances, size, background and border. Each
 * initializer matches its DefaultValue, so an untouched property reads as default in the designer.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace iMESChart.Option
{
    public class Grid :ISerialization
    {
        /// <summary>
        /// Int32.MinValue is both the start value and the declared default, so any real layer index
        /// a user enters differs from it.
        /// </summary>
        [Description("所有图形的 zlevel 值。")]
        [DefaultValue(Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber, "zlevel")]
        public Int32 Zlevel { get; set; } = Int32.MinValue;

        [Description("是否显示直角坐标系网格")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "show")]
        public bool? Show { get; set; } = null;

        #region @ Left
        /// <summary>
        /// Left and LeftType share the "left" key, as do Top and TopType below; the descriptions
        /// give the enum form priority when it is set.
        /// </summary>
        [Description("离容器左侧的距离,如果设定LeftType会以LeftType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "left")]
        public Double Left { get; set; } = -1;
        [Description("离容器左侧的距离")]
        [DefaultValue(LeftType.notuse)]
        [Serialization(true, SerializationType.isEnum, "left")]
        public LeftType LeftType { get; set; } = LeftType.notuse;
        #endregion
        #region @ Top
        [Description("离容器上侧的距离,如果设定TopType会以TopType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "top")]
        public Double Top { get; set; } = -1;
        [Description("离容器左侧的距离")]
        [DefaultValue(TopType.notuse)]
        [Serialization(true, SerializationType.isEnum, "top")]
        public TopType TopType { get; set; } = TopType.notuse;
        #endregion
        [Description("离容器右侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "right")]
        public Double Right { get; set; } = -1;
        [Description("离容器下侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "bottom")]
        public Double Bottom { get; set; } = -1;
        /// <summary>
        /// Width and Height use the same boundary encoding and -1 start value as the four edge
        /// distances.
        /// </summary>
        [Description("grid 组件的宽度")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "width")]
        public Double Width { get; set; } = -1;
        [Description("grid 组件的高度")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "height")]
        public Double Height { get; set; } = -1;

        [Description("背景色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "backgroundColor")]
        public Color? BackgroundColor { get; set; } = null;
        [Description("边框颜色")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.color_argb, "borderColor")]
        public Color? BorderColor { get; set; } = null;
        /// <summary>
        /// The DefaultValue attribute casts Int32.MinValue to double so it equals this double
        /// property's initializer; an int-typed DefaultValue would not compare equal to a boxed
        /// double.
        /// </summary>
        [Description("边框宽度")]
        [DefaultValue((double)Int32.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "borderWidth")]
        public Double BorderWidth { get; set; } = Int32.MinValue;

    }
}
