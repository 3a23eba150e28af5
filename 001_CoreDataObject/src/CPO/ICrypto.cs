/*
 * Contract for hashing and encrypting strings: an Encryption/Decryption pair beside a nullable
 * CryptoKey, MD5 and SHA digests, DES taking two string keys, and RSA over bytes or strings with
 * an EncryptorKey.
 */
using System;

namespace Core.DataObject.CPO
{
    public interface ICrypto
    {
        #region public properties
        /// <summary>
        /// Because the key is nullable, an unset key stays distinct from zero.
        /// </summary>
        System.Nullable<int> CryptoKey { get; set; }
        #endregion

        #region (1) 单向加密
        string Decryption(string paramData);
        string Encryption(string paramData);
        string MD5Encryption(string paramData);
        string SAH256Encryption(string paramData);
        string SHA1Encryption(string paramData);
        string SHA384Encryption(string paramData);
        string SHA512Encryption(string paramData);
        #endregion

        #region (2) 对称加密--DES
        string DESEncryption(string paramData, string paramPublicKey, string paramPriverKey);
        string DESDecryption(string paramHexData, string paramPublicKey, string paramPriverKey);
        #endregion

        #region (3) 非对称加密--RSA
        byte[] RSAEncryptor(byte[] paramOriginalData, EncryptorKey paramEK);
        byte[] RSADecryptor(byte[] paramHexDada, EncryptorKey paramEK);

        /// <summary>
        /// String forms of the RSA pair, taking the same EncryptorKey as the byte-array forms
        /// above.
        /// </summary>
        string RSAEncryptor(string paramOriginalData, EncryptorKey paramEK);
        string RSADecryptor(string paramHexDada, EncryptorKey paramEK);
        #endregion
    }
}
