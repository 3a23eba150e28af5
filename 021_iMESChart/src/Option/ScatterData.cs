/*
 * One scatter point: name, x/y value, marker symbol, size and rotation. Its three constructors
 * chain down to the parameterless one, so each overload leaves the other properties at their
 * initial values.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using iMESChart.Custom;
using iMESChart.Option;

namespace iMESChart.Option
{
    public class ScatterData : ISerialization, ChartData
    {
        [Description("数据项名称。")]
        [DefaultValue(Symbol.notuse)]
        [Serialization(true, SerializationType.isString, "name")]
        public String Name { get; set; } = "";
        /// <summary>
        /// Point.Empty converts implicitly to PointF, so a new point sits at (0, 0); SymbolSize
        /// likewise starts as SizeF.Empty, a 0 by 0 size.
        /// </summary>
        [Description("数据项值。")]
        [Serialization(true, SerializationType.isPointF_Value, "value")]
        public PointF Value { get; set; } = Point.Empty;
        [Description("单个数据标记的图形。")]
        [DefaultValue(Symbol.notuse)]
        [Serialization(true, SerializationType.isEnum, "symbol")]
        public Symbol Symbol { get; set; } = Symbol.notuse;
        [Description("单个数据标记的大小，可以设置成诸如 10 这样单一的数字，也可以用数组分开表示宽和高，例如 [20, 10] 表示标记宽为20，高为10。")]
        [Serialization(true, SerializationType.isSizeF, "symbolSize")]
        public SizeF SymbolSize { get; set; } = SizeF.Empty;
        [Description("单个数据标记的旋转角度（而非弧度）。正值表示逆时针旋转。注意在 markLine 中当 symbol 为 'arrow' 时会忽略 symbolRotate 强制设置为切线的角度。")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.isNumber, "symbolRotate")]
        public double SymbolRotate { get; set; } = int.MinValue;
        /// <summary>
        /// 因為需設置的參數眾多，故加入客製加參數，方便處理
        /// </summary>
        public CustomeSerialization CustomeSerialization { get; set; } = null;
        public ScatterData() : base() { }
        public ScatterData(PointF p) : this() { this.Value = p; }
        /// <summary>
        /// ScatterData("A", p) runs this(p), which runs this() and then sets Value, and only then
        /// is Name set to "A".
        /// </summary>
        public ScatterData(String name, PointF p) : this(p) { this.Name = name; }
    }
}
