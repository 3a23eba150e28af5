using System.Security.Cryptography;

namespace Core.DataObject.CPO
{
    /// <summary>
    /// 加解密祕鑰物件的集合類別
    /// </summary>
    public class EncryptorKey
    {
        /// <summary>
        /// 公鑰
        /// </summary>
        public string XRPublicKey { get; private set; }
        /// <summary>
        /// 私鑰
        /// </summary>
        public string XRPrivateKey { get; private set; }
        /// <summary>
        /// 一個初始化加解密祕鑰物件的集合類別へ
        /// </summary>
        public EncryptorKey() { }
        /// <summary>
        /// 一個初始化加解密祕鑰集合類別，使用提供的公鑰和私鑰值へ
        /// </summary>
        /// <param name="paramPublicKey">AES 物件公鑰</param>
        /// <param name="paramPrivateKey">AES 物件私鑰</param>
        public EncryptorKey(string paramPublicKey, string paramPrivateKey)
        {
            this.XRPublicKey = paramPublicKey;
            this.XRPrivateKey = paramPrivateKey;
        }
    }
}
