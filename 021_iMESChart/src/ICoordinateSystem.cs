namespace iMESChart
{
    /// <summary>
    /// 坐标系接口
    /// </summary>
    public interface ICoordinateSystem
    {

        /// <summary>
        /// 坐标系类型
        /// </summary>
        /// <remarks>
        /// 可选的有直角坐标系rect new ICartesian2d 和 极坐标系polar new IPolar
        /// </remarks>
        CoordinateSystem CoordinateSystem { get; set; }
    }
}
