/*
 * Provides string and byte helpers for several schemes: a keyed byte shift over UTF-16 text,
 * Base64 digests from standard hash algorithms, DES over UTF-8 text, block-wise RSA over bytes
 * with Base64 wrappers for strings, RSA key-pair export as XML, and URL-safe Base64. The shift
 * methods depend on CryptoKey. It must be set through the Int32 constructor or the property before
 * Encryption(string) or Decryption runs, because both get their offset from it through
 * CalculateKey. The string RSA methods convert text and delegate to the byte overloads, which read
 * XML keys from EncryptorKey, such as the pair GenerateKey returns.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using System.Web;

namespace Core.DataObject.CPO
{
    /// <summary>
    /// 加解密強度 LV1
    /// </summary>
    public class Crypto : ICrypto
    {
        /// <summary>
        /// Seed for the byte shift. While it is null, Encryption(string) and Decryption throw from
        /// CalculateKey.
        /// </summary>
        public int? CryptoKey { get; set; }

        /// <summary>
        /// Leaves CryptoKey null, so only the hash, DES, RSA and Base64 members work until the key
        /// is assigned.
        /// </summary>
        public Crypto()
        { }

        public Crypto(Int32 paramKey)
        {
            this.CryptoKey = paramKey;
        }

        /// <summary>
        /// Reverses Encryption(string). It drops the three-character prefix and subtracts the same
        /// offset from each non-zero UTF-16 byte. Zero bytes, such as the high byte of an ASCII
        /// character, stay zero. With k = 9, byte 74 becomes 65, so 'J' turns back into 'A'. A byte
        /// below k gives a negative number, which byte.Parse rejects with OverflowException. Input
        /// shorter than three characters makes Substring throw.
        /// </summary>
        public string Decryption(string paramData)
        {
            Byte[] encodeByte = System.Text.Encoding.Unicode.GetBytes(paramData.Substring(3));
            Byte[] decodeByte = new Byte[encodeByte.Length];

            int k = this.CalculateKey();

            for (int i = 0; i <= encodeByte.Length - 1; i++)
            {
                if (int.Parse(encodeByte[i].ToString()) != 0)
                    decodeByte[i] = byte.Parse((int.Parse(encodeByte[i].ToString()) - k).ToString());
                else
                    decodeByte[i] = 0;
            }

            return System.Text.Encoding.Unicode.GetString(decodeByte);
        }

        /// <summary>
        /// Builds the shift from the decimal text of CryptoKey. Starting at 10, it adds the
        /// character code at each even position and subtracts the one at each odd position. It then
        /// takes the absolute value and reduces results above 43 modulo 43, so the offset lies in
        /// 0..43. Key 12 gives 10 + 49 - 50 = 9. Key 5 gives 10 + 53 = 63, reduced to 20. A
        /// negative key counts its '-' (code 45) as the first term.
        /// </summary>
        private int CalculateKey()
        {
            if (!this.CryptoKey.HasValue || string.IsNullOrEmpty(this.CryptoKey.ToString()))
                throw new NullReferenceException("[EK] has not been set！！");

            List<char> keyChar = this.CryptoKey.Value.ToString().ToList();

            int k = 10;

            for (int i = 0; i <= keyChar.Count - 1; i++)
            {
                if (i % 2 == 0)
                    k += keyChar[i];
                else
                    k -= keyChar[i];
            }

            if (k < 0)
                k = Math.Abs(k);

            return k > 43 ? k % 43 : k;
        }

        /// <summary>
        /// 文字加密
        /// </summary>
        /// <param name="paramData"></param>
        /// <returns></returns>
        public string Encryption(string paramData)
        {
            // Adds the CalculateKey offset to each non-zero byte of the UTF-16LE encoding and
            // prefixes "@ $", which Decryption strips. With k = 9, 'A' (bytes 65, 0) becomes bytes
            // 74, 0, that is 'J'. Any byte of 256 - k or more makes byte.Parse throw
            // OverflowException, so with k = 9 a byte of 247 or above fails.
            Byte[] decodeByte = System.Text.Encoding.Unicode.GetBytes(paramData);
            Byte[] encodeByte = new Byte[decodeByte.Length];

            int k = this.CalculateKey();

            for (int i = 0; i <= decodeByte.Length - 1; i++)
            {
                if (int.Parse(decodeByte[i].ToString()) != 0)
                    encodeByte[i] = byte.Parse((int.Parse(decodeByte[i].ToString()) + k).ToString());
                else
                    encodeByte[i] = 0;
            }

            return '@' + " $" + System.Text.Encoding.Unicode.GetString(encodeByte);
        }

        /// <summary>
        /// Hashes the text encoded with Encoding.Default, so the digest depends on the process's
        /// default encoding, and returns it as standard Base64. The named hash methods below differ
        /// only in the algorithm they pass in.
        /// </summary>
        public string Encryption(string paramData, HashAlgorithm paramEncryptObj)
        {
            byte[] Data = Encoding.Default.GetBytes(paramData);

            Byte[] result = paramEncryptObj.ComputeHash(Data);

            return Convert.ToBase64String(result);
        }

        /// <summary>
        /// MD5加密
        /// </summary>
        /// <param name="paramData"></param>
        /// <returns></returns>
        public string MD5Encryption(string paramData)
        {
            return this.Encryption(paramData, MD5.Create());
        }

        /// <summary>
        /// SAH256加密
        /// </summary>
        /// <param name="paramData"></param>
        /// <returns></returns>
        public string SAH256Encryption(string paramData)
        {
            return this.Encryption(paramData, new SHA256CryptoServiceProvider());
        }

        /// <summary>
        /// SHA1加密
        /// </summary>
        /// <param name="paramData"></param>
        /// <returns></returns>
        public string SHA1Encryption(string paramData)
        {
            return this.Encryption(paramData, new SHA1CryptoServiceProvider());
        }

        /// <summary>
        /// SHA384加密
        /// </summary>
        /// <param name="paramData"></param>
        /// <returns></returns>
        public string SHA384Encryption(string paramData)
        {
            return this.Encryption(paramData, new SHA384CryptoServiceProvider());
        }

        /// <summary>
        /// SHA512加密
        /// </summary>
        /// <param name="paramData"></param>
        /// <returns></returns>
        public string SHA512Encryption(string paramData)
        {
            return this.Encryption(paramData, new SHA512CryptoServiceProvider());
        }

        /// <summary>
        /// DES文字加密
        /// </summary>
        /// <param name="paramData">原本數據</param>
        /// <param name="paramPublicKey">公鑰</param>
        /// <param name="paramPrivateKey">私鑰</param>
        /// <returns></returns>
        public string DESEncryption(string paramData, string paramPublicKey, string paramPrivateKey)
        {
            //原數據
            Byte[] inputByteArray = System.Text.Encoding.UTF8.GetBytes(paramData);

            //準備DES加密物件
            DESCryptoServiceProvider encryptObj = new DESCryptoServiceProvider();
            MemoryStream encryptStream = new MemoryStream();
            CryptoStream cryptoStream = null;

            // The first string becomes the DES key and the second the IV, both as UTF-8 bytes. DES
            // needs eight bytes for each, so other lengths make CreateEncryptor throw.
            // FlushFinalBlock writes the padded last block; 5 input bytes yield 8, and 8 yield 16.
            cryptoStream = new CryptoStream(encryptStream, encryptObj.CreateEncryptor(System.Text.Encoding.UTF8.GetBytes(paramPublicKey), Encoding.UTF8.GetBytes(paramPrivateKey)), CryptoStreamMode.Write);

            //寫入數據
            cryptoStream.Write(inputByteArray, 0, inputByteArray.Length);
            //完成寫入
            cryptoStream.FlushFinalBlock();

            // Base64 never contains '%', so swapping '+' for '%' can be undone; DESDecryption
            // swaps it back before decoding.
            return Convert.ToBase64String(encryptStream.ToArray()).Replace('+', '%');
        }

        /// <summary>
        /// DES解密
        /// </summary>
        /// <param name="paramHexData">加密後數據</param>
        /// <param name="paramPublicKey">公鑰</param>
        /// <param name="paramPrivateKey">私鑰</param>
        /// <returns></returns>
        public string DESDecryption(string paramHexData, string paramPublicKey, string paramPrivateKey)
        {
            // Undoes the '%' swap, so the same two strings as in DESEncryption must be passed. A
            // wrong key or IV usually fails the padding check with a CryptographicException from
            // FlushFinalBlock.
            Byte[] inputByteArray = Convert.FromBase64String(paramHexData.Replace('%', '+'));
            //準備DES加密物件
            DESCryptoServiceProvider encryptObj = new DESCryptoServiceProvider();
            MemoryStream encryptStream = new MemoryStream();
            CryptoStream cryptoStream = null;

            cryptoStream = new CryptoStream(encryptStream, encryptObj.CreateDecryptor(System.Text.Encoding.UTF8.GetBytes(paramPublicKey), System.Text.Encoding.UTF8.GetBytes(paramPrivateKey)), CryptoStreamMode.Write);

            //寫入數據
            cryptoStream.Write(inputByteArray, 0, inputByteArray.Length);
            //完成寫入
            cryptoStream.FlushFinalBlock();

            return Encoding.UTF8.GetString(encryptStream.ToArray());
        }

        /// <summary>
        /// RSA 加密
        /// </summary>
        /// <param name="paramOriginalData">真實數據</param>
        /// <param name="paramEK">加解密強度與密鑰</param>
        /// <returns></returns>
        public byte[] RSAEncryptor(byte[] paramOriginalData, EncryptorKey paramEK)
        {
            // Encrypts in slices because a 1024-bit key with PKCS#1 v1.5 padding (the false
            // argument to Encrypt) takes at most 128 - 11 = 117 bytes per call and returns 128
            // bytes. The two sizes below are fixed to those values.
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();

            int originalDataSize = 117;
            int encryptDataSize = 128;

            if (paramOriginalData == null || paramOriginalData.Length == 0 || paramEK == null)
                throw new NotSupportedException();

            if (!string.IsNullOrEmpty(paramEK.XRPublicKey))
                rsa.FromXmlString(paramEK.XRPublicKey);
            else
                throw new NullReferenceException("找不到公鑰資訊");

            //原始檔案的分批數據
            byte[] originalByte;

            //資料流
            using (MemoryStream outStream = new MemoryStream())
            {
                originalByte = new byte[originalDataSize];

                //開始的值
                int currentPosition = 0;

                //初始數據大小
                int dataSize = originalByte.Length;
                // Each pass copies up to 117 bytes from currentPosition and appends a 128-byte
                // block. For 300 input bytes the slices are 117, 117 and 66, giving 384 output
                // bytes. RSADecryptor relies on this block size to split the output again.
                while (true)
                {
                    //如果剩餘的數據不足,則下一次的數據大小等於剩餘的數據
                    if (currentPosition + dataSize > paramOriginalData.Length)
                        dataSize = paramOriginalData.Length - currentPosition;

                    //分批數據
                    originalByte = new byte[dataSize];
                    Array.Copy(paramOriginalData, currentPosition, originalByte, 0, dataSize);

                    //當前傳入數據的最後位置
                    currentPosition = currentPosition + dataSize;

                    //將數據加密後轉byte[]寫入資料流
                    outStream.Write(rsa.Encrypt(originalByte, false), 0, encryptDataSize);

                    //清除此次加密的快取資料
                    Array.Clear(originalByte, 0, dataSize);

                    if (currentPosition >= paramOriginalData.Length)
                        break;
                }

                return outStream.ToArray();
            }
        }

        /// <summary>
        /// RSA 解密
        /// </summary>
        /// <param name="paramHexDada">加密後數據</param>
        /// <param name="paramEK">加解密強度與密鑰</param>
        /// <returns></returns>
        public byte[] RSADecryptor(byte[] paramHexDada, EncryptorKey paramEK)
        {
            // Splits the input into 128-byte blocks, decrypts each with the private XML key, and
            // joins the plaintext slices. Output of RSAEncryptor is always a multiple of 128
            // bytes. Any other length leaves a short last block, and Array.Copy then throws
            // ArgumentException.
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
            int decryptDataSize = 128;
            byte[] decryptByte;
            int currentPosition = 0;
            int dataSize = 0;

            if (paramHexDada == null || paramHexDada.Length == 0 || paramEK == null)
                throw new NotSupportedException();

            if (!string.IsNullOrEmpty(paramEK.XRPrivateKey))
                rsa.FromXmlString(paramEK.XRPrivateKey);
            else
                throw new NullReferenceException("找不到私鑰資訊");

            using (MemoryStream outStream = new MemoryStream(paramHexDada.Length))
            {
                decryptByte = new byte[decryptDataSize];
                dataSize = decryptByte.Length;
                while (true)
                {
                    Array.Copy(paramHexDada, currentPosition, decryptByte, 0, dataSize);
                    currentPosition += dataSize;

                    //解密後轉為byte[]
                    byte[] bytesDecrypted = rsa.Decrypt(decryptByte, false);

                    //將解密後的資料流寫入記憶體中
                    outStream.Write(bytesDecrypted, 0, bytesDecrypted.Length);

                    //清空快取
                    Array.Clear(bytesDecrypted, 0, bytesDecrypted.Length);
                    Array.Clear(decryptByte, 0, dataSize);

                    if (currentPosition >= paramHexDada.Length)
                        break;
                }

                return outStream.ToArray();
            }
        }

        /// <summary>
        /// RSA文字加密
        /// </summary>
        /// <param name="paramOriginalData"></param>
        /// <param name="paramEK"></param>
        /// <returns></returns>
        public string RSAEncryptor(string paramOriginalData, EncryptorKey paramEK)
        {
            // Rejects null or empty text with NotSupportedException, then Base64-encodes the
            // joined blocks of the UTF-8 bytes. RSADecryptor(string) reverses each step and
            // expects standard Base64, without the DES '%' swap.
            if (string.IsNullOrEmpty(paramOriginalData) || paramEK == null)
                throw new NotSupportedException();

            byte[] original = Encoding.UTF8.GetBytes(paramOriginalData);

            byte[] encryptByte = this.RSAEncryptor(original, paramEK);

            //因為檔案過長所以改用切割加密後的byte[] to Base64字串轉換
            //而Original是使用UTF8轉換
            return Convert.ToBase64String(encryptByte);
        }

        /// <summary>
        /// RSA文字解密
        /// </summary>
        /// <param name="paramHexDada"></param>
        /// <param name="paramEK"></param>
        /// <returns></returns>
        public string RSADecryptor(string paramHexDada, EncryptorKey paramEK)
        {
            if (string.IsNullOrEmpty(paramHexDada) || paramEK == null)
                throw new NotSupportedException();

            byte[] decryptByte = Convert.FromBase64String(paramHexDada);

            byte[] Decryptor = this.RSADecryptor(decryptByte, paramEK);

            return Encoding.UTF8.GetString(Decryptor);
        }

        /// <summary>
        /// 產生密鑰匙
        /// </summary>
        /// <param name="paramPublicKey">輸出公鑰</param>
        /// <param name="paramPrivate">輸出私鑰</param>
        public void GenerateKey(ref string paramPublicKey, ref string paramPrivate)
        {
            // Uses a named container in the machine key store. The provider therefore opens the
            // pair already stored under that name, or creates and stores one on first use, so
            // repeated calls on one machine return the same pair. A newly created key is 1024 bits
            // by default, which matches the 128-byte blocks of the RSA methods.
            CspParameters param = new CspParameters
            {
                KeyContainerName = "RsaCspParameters_Key",
                Flags = CspProviderFlags.UseMachineKeyStore,
                ProviderName = "Microsoft Strong Cryptographic Provider",
                ProviderType = 1
            };

            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(param);
            // ToXmlString(false) exports only the public parameters; true adds the private ones
            // that RSADecryptor needs.
            paramPublicKey = rsa.ToXmlString(false);
            paramPrivate = rsa.ToXmlString(true);
        }

        /// <summary>
        /// UrlTokenEncode uses '-' and '_' in place of '+' and '/' and replaces the '=' padding
        /// with a trailing digit that gives the padding count; Base64UrlDecode reverses this and
        /// reads the bytes as UTF-8.
        /// </summary>
        public static string Base64UrlEncode(string paramData)
        {
            Byte[] bytes = Encoding.UTF8.GetBytes(paramData);

            return System.Web.HttpServerUtility.UrlTokenEncode(bytes);
        }

        public static string Base64UrlDecode(string paramData)
        {
            byte[] bytes = System.Web.HttpServerUtility.UrlTokenDecode(paramData);

            return Encoding.UTF8.GetString(bytes);
        }
    }
}
