using iMESChart.Custom;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Web;

namespace iMESChart.Option
{
    /// <summary>
    /// MarkLine 组件中各数据Point
    /// </summary>
    public class MarkLinePoint : ISerialization
    {
        /// <summary>
        /// 标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10。
        /// </summary>
        /// <value>The size of the symbol.</value>
        [Description("标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10。")]
        [System.ComponentModel.DefaultValue(null)]
        [SerializationAttribute(true, SerializationType.isSizeF, "symbolSize")]
        public SizeF? SymbolSize { get; set; }

        /// <summary>
        /// 特殊的标注类型，用于标注最大值最小值等。
        /// </summary>
        /// <value>The type.</value>
        [Description("特殊的标注类型，用于标注最大值最小值等。")]
        [DefaultValue(MarkLinePointType.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "type")]
        public MarkLinePointType Type { get; set; } = MarkLinePointType.notuse;

        /// <summary>
        /// 在使用 type 时有效，用于指定在哪个维度上指定最大值最小值，可以是 0（xAxis, radiusAxis），1（yAxis, angleAxis），默认使用第一个数值轴所在的维度。
        /// </summary>
        /// <value>The index of the value.</value>
        [Description("在使用 type 时有效，用于指定在哪个维度上指定最大值最小值，可以是 0（xAxis, radiusAxis），1（yAxis, angleAxis），默认使用第一个数值轴所在的维度。")]
        [DefaultValue(int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber, "valueIndex")]
        public int ValueIndex { get; set; } = int.MinValue;
        /// <summary>
        /// 在使用 type 时有效，用于指定在哪个维度上指定最大值最小值。这可以是维度的直接名称，例如折线图时可以是x、angle等、candlestick 图时可以是open、close等维度名称。
        /// </summary>
        /// <value>The value dim.</value>
        [Description("在使用 type 时有效，用于指定在哪个维度上指定最大值最小值。这可以是维度的直接名称，例如折线图时可以是x、angle等、candlestick 图时可以是open、close等维度名称。")]
        [DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "valueDim")]
        public string ValueDim { get; set; } = "";
        /// <summary>
        /// 起点或终点的坐标。坐标格式视系列的坐标系而定，可以是直角坐标系上的 x, y，也可以是极坐标系上的 radius, angle。
        /// </summary>
        /// <value>The coord.</value>
        [Description("起点或终点的坐标。坐标格式视系列的坐标系而定，可以是直角坐标系上的 x, y，也可以是极坐标系上的 radius, angle。")]
        [SerializationAttribute(true, SerializationType.isPointF_Value, "coord")]
        public PointF Coord { get; set; } = new PointF(int.MinValue, int.MinValue);
        /// <summary>
        /// 标注名称，将会作为文字显示。
        /// </summary>
        /// <value>The name.</value>
        [Description("标注名称，将会作为文字显示。")]
        [DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "name")]
        public string Name { get; set; } = "";
        /// <summary>
        /// 相对容器的屏幕 x 坐标，单位像素。
        /// </summary>
        /// <value>The x.</value>
        [Description("相对容器的屏幕 x 坐标，单位像素。")]
        [DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.boundary, "x")]
        public double X { get; set; } = int.MinValue;
        /// <summary>
        /// 相对容器的屏幕 y 坐标，单位像素。
        /// </summary>
        /// <value>The y.</value>
        [Description("相对容器的屏幕 x 坐标，单位像素。")]
        [DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.boundary, "y")]
        public double Y { get; set; } = int.MinValue;
        /// <summary>
        /// x 值为给定值的标记线，仅对数据值是一项的设置有效。例如：100。或对于 'time' 类型的 xAxis，可以设置为：2020-01-01。
        /// </summary>
        /// <value>The x axis.</value>
        [Description("x 值为给定值的标记线，仅对数据值是一项的设置有效。例如：100。或对于 'time' 类型的 xAxis，可以设置为：2020-01-01。")]
        [DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "xAxis")]
        public string xAxis { get; set; } = "";
        /// <summary>
        /// Y 值为给定值的标记线，仅对数据值是一项的设置有效。例如：100。或对于 'time' 类型的 xAxis，可以设置为：2020-01-01。
        /// </summary>
        /// <value>The y axis.</value>
        [Description("Y 值为给定值的标记线，仅对数据值是一项的设置有效。例如：100。或对于 'time' 类型的 xAxis，可以设置为：2020-01-01。")]
        [DefaultValue("")]
        [SerializationAttribute(true, SerializationType.isString, "yAxis")]
        public string yAxis { get; set; } = "";
        /// <summary>
        /// 在使用 type 时有效，用于指定在哪个维度上指定最大值最小值，可以是 0（xAxis, radiusAxis），1（yAxis, angleAxis），默认使用第一个数值轴所在的维度。
        /// </summary>
        /// <value>The value.</value>
        [Description("在使用 type 时有效，用于指定在哪个维度上指定最大值最小值，可以是 0（xAxis, radiusAxis），1（yAxis, angleAxis），默认使用第一个数值轴所在的维度。")]
        [DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber, "value")]
        public double Value { get; set; } = int.MinValue;
        /// <summary>
        /// 标记的图形
        /// </summary>
        /// <value>The symbol.</value>
        [Description("标记的图形")]
        [DefaultValue(Symbol.notuse)]
        [SerializationAttribute(true, SerializationType.isEnum, "symbol")]
        public Symbol Symbol { get; set; } = Symbol.notuse;

        /// <summary>
        /// 标记的旋转角度（而非弧度）。正值表示逆时针旋转。注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度。
        /// </summary>
        /// <value>The rotation of the symbol.</value>
        [Description("标记的旋转角度（而非弧度）。正值表示逆时针旋转。注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度。")]
        [DefaultValue((double)int.MinValue)]
        [SerializationAttribute(true, SerializationType.isNumber, "symbolRotate")]
        public double SymbolRotate { get; set; } = int.MinValue;

        /// <summary>
        /// 该数据项线的样式，起点和终点项的 lineStyle会合并到一起。
        /// </summary>
        /// <value>The line style.</value>
        [Description("该数据项线的样式，起点和终点项的 lineStyle会合并到一起。")]
        [SerializationAttribute(true, SerializationType.isStructuredObject, "lineStyle")]
        public LineStyle LineStyle { get; set; } = new LineStyle();

        /// <summary>
        /// 该数据项标签的样式，起点和终点项的 label会合并到一起。
        /// </summary>
        /// <value>The label.</value>
        [Description("该数据项标签的样式，起点和终点项的 label会合并到一起。")]
        [SerializationAttribute(true, SerializationType.isStructuredObject, "label")]
        public Label_CoordinateSystem Label { get; set; } = new Label_CoordinateSystem();
    }
}
