namespace iMESChart
{
    /// <summary>
    /// 直角坐标系接口
    /// </summary>
    /// <remarks>
    /// 可选的有rect/cartesian2d、polar/极坐标系、geo/地理坐标系
    /// </remarks>
    public interface ICartesian2d
    {

        /// <summary>
        /// gridIndex
        /// </summary>
        /// <remarks>
        /// 坐标系（"grid"）的索引
        /// </remarks>
        int AxisIndex_X { get; set; }
        /// <summary>
        /// gridIndex
        /// </summary>
        /// <remarks>
        /// 坐标系（"grid"）的索引
        /// </remarks>

        int AxisIndex_Y { get; set; }
    }
}
