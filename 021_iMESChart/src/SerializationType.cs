namespace iMESChart
{
    /// <summary>
    /// json序列化方式
    /// </summary>
    internal enum SerializationType
    {
        /// <summary>
        /// 不使用（一般用于该标签不采用json序列化）
        /// </summary>
        notuse,
        /// <summary>
        /// 仅做字符串
        /// </summary>
        isString,
        /// <summary>
        /// 用ms.eval处理字符串，当回调js方法时使用
        /// </summary>
        isString_Func,
        /// <summary>
        /// 枚举量
        /// </summary>
        isEnum,
        /// <summary>
        /// 数值
        /// </summary>
        isNumber,
        /// <summary>
        /// 正数
        /// </summary>
        isNumber_Positive,
        /// <summary>
        /// [0,1]数值
        /// </summary>
        isNumber_0To1,
        /// <summary>
        /// [1, +∞)
        /// </summary>
        isNumber_1To,
        /// <summary>
        /// IList（或其子类）序列化
        /// </summary>
        isSize,
        /// <summary>
        /// IListF（或其子类）序列化
        /// </summary>
        isSizeF,
        /// <summary>
        /// IPoint（或其子类）序列化
        /// </summary>
        isPoint,
        /// <summary>
        /// IPointF（或其子类）序列化
        /// </summary>
        isPointF,
        /// <summary>
        /// IPointF（或其子类）序列化，仅保留Value属性
        /// </summary>
        isPointF_Value,
        /// <summary>
        /// 布尔
        /// </summary>
        isBool,
        /// <summary>
        /// 布尔?
        /// </summary>
        isBool_Nul,
        /// <summary>
        /// 直接序列化List
        /// </summary>
        isList,
        /// <summary>
        /// List采用自定义序列化方法
        /// </summary>
        isList_Serialization,
        /// <summary>
        /// 序列化出对象
        /// </summary>
        isSerializationObject,
        /// <summary>
        /// 仅创建结构体对象{}
        /// </summary>
        isStructuredObject,
        /// <summary>
        /// 仅创建结构体对象{}，且使用show属性
        /// </summary>
        isStructuredObject_UseShow,

        /// <summary>
        /// rgba颜色
        /// </summary>
        color_argb,
        /// <summary>
        /// [0, 360]
        /// </summary>
        angle_360,
        /// <summary>
        /// [0, 180]
        /// </summary>
        angle_180,
        /// <summary>
        /// [0, 90]
        /// </summary>
        angle_90,
        /// <summary>
        /// [min,max]的数组边界——直接输出两个数
        /// </summary>
        boundary


    }
}
