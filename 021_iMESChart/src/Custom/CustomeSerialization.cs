using System.Collections.Generic;
using System.Reflection;

namespace iMESChart.Custom
{
    /// <summary>
    /// 自定义json序列化处理
    /// </summary>
    public interface CustomeSerialization
    {
        /// <summary>
        /// 自定义序列化
        /// </summary>
        /// <param name="instance">当前实例对象</param>
        /// <param name="Properties">类的属性</param>
        /// <param name="setting">序列化的设置</param>
        /// <returns></returns>
        string Serialization(object instance, PropertyInfo[] Properties, Dictionary<string, object> setting);
    }
}
