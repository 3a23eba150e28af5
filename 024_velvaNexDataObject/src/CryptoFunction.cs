namespace velvaNex.DataObject
{
    /// <summary>
    /// 加解密枚举
    /// </summary>
    public enum CryptoFunction
    {
        /// <summary>
        /// 无加密
        /// </summary>
        NONE,

        /// <summary>
        /// DES 方式加解密(对称加解密)
        /// (如WEBSERVICE需要进行加解密编程时使用)
        /// </summary>
        DES,

        /// <summary>
        /// RSA 方式加解密(非对称加解密）
        /// (如WEBSERVICE需要进行加解密编程时使用)
        /// </summary>
        RSA
    }
}
