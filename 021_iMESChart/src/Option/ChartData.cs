/*
 * Chart data item contract: a category (axis) name plus a CustomeSerialization instance that holds
 * its custom serialization method.
 */
using iMESChart.Custom;

namespace iMESChart.Option
{
    public interface ChartData
    {
        /// <summary>
        /// 类目名（坐标名）
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// 自定义序列化方法接口实现
        /// </summary>
        CustomeSerialization CustomeSerialization { get; set; }



    }
}
