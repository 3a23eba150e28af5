/*
 * Describes one data-zoom option block as plain properties. Each property carries a Serialization
 * attribute that gives its output key and a SerializationType saying how the serializer encodes
 * the value. Every property starts at the value its DefaultValue attribute names (null, notuse, -1
 * or an empty list), so the Windows Forms designer and property grid treat an untouched property
 * as default. Left/LeftType and Top/TopType each pair a number with an enum under one shared key,
 * and the serializer decides how each pair is reconciled.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;

namespace iMESChart.Option
{
    public class DataZoom :ISerialization
    {
        [Description("是否停止组件的功能。")]
        [DefaultValue(null)]
        [Serialization(true, SerializationType.isBool_Nul, "disabled")]
        public bool? Disabled { get; set; } = null;
        [Description("")]
        [DefaultValue(DataZoomType.notuse)]
        [Serialization(true, SerializationType.isEnum, "type")]
        public DataZoomType Type { get; set; } = DataZoomType.notuse;
        /// <summary>
        /// With Content visibility the designer persists the items of this list instead of
        /// assigning a new list. The list starts empty rather than null, so callers can add axis
        /// indices at once; yAxisIndex below works the same way.
        /// </summary>
        [Description("设置 dataZoom-inside 组件控制的 x轴（即xAxis，是直角坐标系中的概念，参见 grid）。不指定时，当 dataZoom - inside.orient 为 'horizontal'时，默认控制和 dataZoom 平行的第一个 xAxis。但是不建议使用默认值，建议显式指定。如果是 number 表示控制一个轴，如果是 Array 表示控制多个轴。")]
        [Editor(typeof(CollectionEditor), typeof(CollectionEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Serialization(true, SerializationType.isList, "xAxisIndex")]
        public List<UInt32> xAxisIndex { get; set; } = new List<uint>();
        [Description("设置 dataZoom-inside 组件控制的 y轴（即yAxis，是直角坐标系中的概念，参见 grid）。不指定时，当 dataZoom - inside.orient 为 'vertical'时，默认控制和 dataZoom 平行的第一个 yAxis。但是不建议使用默认值，建议显式指定。如果是 number 表示控制一个轴，如果是 Array 表示控制多个轴。")]
        [Editor(typeof(CollectionEditor), typeof(CollectionEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Serialization(true, SerializationType.isList, "yAxisIndex")]
        public List<UInt32> yAxisIndex { get; set; } = new List<uint>();
        [Description("布局方式是横还是竖。不仅是布局方式，对于直角坐标系而言，也决定了，缺省情况控制横向数轴还是纵向数轴。")]
        [DefaultValue(Orient.notuse)]
        [Serialization(true, SerializationType.isEnum, "orient")]
        public Orient Orient { get; set; } = Orient.notuse;

        #region @ Left
        /// <summary>
        /// Left is encoded as a boundary value, while LeftType below is written under the same
        /// "left" key; the description says LeftType takes precedence once it is set.
        /// </summary>
        [Description("只有Type為slider需要設置，离容器左侧的距离,如果设定LeftType会以LeftType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "left")]
        public Double Left { get; set; } = -1;
        [Description("只有Type為slider需要設置，离容器左侧的距离")]
        [DefaultValue(LeftType.notuse)]
        [Serialization(true, SerializationType.isEnum, "left")]
        public LeftType LeftType { get; set; } = LeftType.notuse;
        #endregion
        #region @ Top
        /// <summary>
        /// Top and TopType are paired the same way, both targeting the "top" key.
        /// </summary>
        [Description("只有Type為slider需要設置，离容器上侧的距离,如果设定TopType会以TopType为主")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "top")]
        public Double Top { get; set; } = -1;
        [Description("只有Type為slider需要設置，离容器左侧的距离")]
        [DefaultValue(TopType.notuse)]
        [Serialization(true, SerializationType.isEnum, "top")]
        public TopType TopType { get; set; } = TopType.notuse;
        #endregion
        [Description("只有Type為slider需要設置，离容器右侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "right")]
        public Double Right { get; set; } = -1;
        [Description("只有Type為slider需要設置，离容器下侧的距离")]
        [DefaultValue(-1d)]
        [Serialization(true, SerializationType.boundary, "bottom")]
        public Double Bottom { get; set; } = -1;

    }
}
