namespace velvaNex.DataObject.CPO
{
    /// <summary>
    /// 加密解密 接口
    /// </summary>
    public interface ICrypto
    {
        /// <summary>
        /// 内部使用的加密算法Key
        /// </summary>
        int? CryptoKey { get; set; }
        /// <summary>
        ///  解密
        /// </summary>
        /// <param name="paramData">需解密的数据</param>
        /// <returns>解密后的字符</returns>
        string Decryption(string paramData);

        /// <summary>
        ///  加密
        /// </summary>
        /// <param name="paramData">需加密的数据</param>
        /// <returns>加密后的字符</returns>
        string Encryption(string paramData);

        /// <summary>
        /// MD5 加密
        /// </summary>
        /// <param name="paramData">需加密数据</param>
        /// <returns>加密数据</returns>
        string MD5Encryption(string paramData);

        /// <summary>
        /// SAH256 加密
        /// </summary>
        /// <param name="paramData">需加密数据</param>
        /// <returns>加密数据</returns>
        string SAH256Encryption(string paramData);
        
         /// <summary>
        /// SHA1 加密
        /// </summary>
        /// <param name="paramData">需加密数据</param>
        /// <returns>加密后的数据</returns>
        string SHA1Encryption(string paramData);

        /// <summary>
        /// SHA384 加密
        /// </summary>
        /// <param name="paramData">需加密数据</param>
        /// <returns>加密后的数据</returns>
        string SHA384Encryption(string paramData);

        /// <summary>
        /// SHA512 加密
        /// </summary>
        /// <param name="paramData">需加密数据</param>
        /// <returns>加密后的数据</returns>
        string SHA512Encryption(string paramData);
  
        /// <summary>
        /// DES 加密
        /// </summary>
        /// <param name="paramData">加密数据</param>
        /// <param name="paramPublicKey">公匙</param>
        /// <param name="paramPriverKey">私匙</param>
        /// <returns>加密后的数据</returns>
        string DESEncryption(string paramData, string paramPublicKey, string paramPriverKey = "");

        /// <summary>
        /// DES 解密
        /// </summary>
        /// <param name="paramHexData">解密数据</param>
        /// <param name="paramPublicKey">公匙</param>
        /// <param name="paramPriverKey">私匙</param>
        /// <returns>解密后的数据</returns>
        string DESDecryption(string paramHexData, string paramPublicKey, string paramPriverKey = "");

        /// <summary>
        /// RSA 加密
        /// </summary>
        /// <param name="paramOriginalData">原始数据</param>
        /// <param name="paramEK">加密主键</param>
        byte[] RSAEncryptor(byte[] paramOriginalData, EncryptorKey paramEK);

        /// <summary>
        /// RSA 解密
        /// </summary>
        /// <param name="paramHexDada">加密数据</param>
        /// <param name="paramEK">加密主键</param>
        /// <returns>解密后的数据</returns>
        byte[] RSADecryptor(byte[] paramHexDada, EncryptorKey paramEK);

        /// <summary>
        /// RSA 加密
        /// </summary>
        /// <param name="paramOriginalData">原始数据</param>
        /// <param name="paramEK">加密主键</param>
        string RSAEncryptor(string paramOriginalData, EncryptorKey paramEK);

        /// <summary>
        /// RSA 解密
        /// </summary>
        /// <param name="paramHexDada">加密数据</param>
        /// <param name="paramEK">加密主键</param>
        /// <returns>解密后的数据</returns>
        string RSADecryptor(string paramHexDada, EncryptorKey paramEK);
    }
}
