using System.ComponentModel;
namespace iMESChart.Option
{
    /// <summary>
    /// 文本标签的视觉引导线样式。只在饼图,漏斗图标签 position 为 'outsider' 的时候有效。
    /// </summary>
    public class LabelLine_Pie : LabelLine_Ext
    {
        /// <summary>
        /// 视觉引导线第一段的长度
        /// </summary>
        [Description("视觉引导线第一段的长度")]
        [DefaultValue(int.MinValue)]
        [Serialization(true, SerializationType.isNumber_Positive, "length")]
        public int Length { get; set; } = int.MinValue;
        /// <summary>
        /// 通过调整第二段线的长度，限制引导线与扇区法线的最大夹角。设置为小于 90 度的值保证引导线不会和扇区交叉。可以设置为 0 - 180 度
        /// </summary>
        [Description("通过调整第二段线的长度，限制引导线与扇区法线的最大夹角。设置为小于 90 度的值保证引导线不会和扇区交叉。可以设置为 0 - 180 度")]
        [DefaultValue((double)int.MinValue)]
        [Serialization(true, SerializationType.angle_180, "maxSurfaceAngle")]
        public double MaxSurfaceAngle { get; set; } = int.MinValue;
    }
}
