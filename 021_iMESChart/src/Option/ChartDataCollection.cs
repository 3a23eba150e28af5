using iMESChart.Custom;

namespace iMESChart.Option
{
    /// <summary>
    /// 坐标数据的集合的接口
    /// </summary>
    public interface ChartDataCollection
    {
        /// <summary>
        /// 设置自定义序列化方法
        /// </summary>
        /// <param name="custom"></param>
        void SetCustomeSerialization(CustomeSerialization custom);
    }
}
