/*
 * Lazily builds one shared CDOCK record of four key strings and serves them through static
 * accessors. The first accessor call runs Buile, which halves each byte of an embedded table,
 * reads it as UTF-16 text, RSA-decrypts it three times with a key built from EK1 and EK2, then
 * restores escaped characters and parses the JSON.
 */
using System;

namespace Core.DataObject.CPO {
    public class CPK {
        /// <summary>
        /// Stays null until Buile finishes; each accessor checks it, so an exception during Buile
        /// leaves it null and the next call retries.
        /// </summary>
        private static CDOCK PK_IV { get; set; }
        public CPK() { }

        static void Buile() {

            Crypto crypto = new Crypto();
            EncryptorKey cek = new EncryptorKey(EK1(), EK2());

            var mRPKsub = "";
            var tRPKsub = "";

            // Encrypted key bundle placeholder
            byte[] keyVal = { };
            int index;
            // Right-shifts every byte by one, so 0x82 becomes 0x41, before UTF-16 decoding.
            for (index = 0; !(index > (keyVal.Length - 1)); index = index + 1) {
                keyVal[index] = (byte)(keyVal[index] >> 1);
            }

            tRPKsub = System.Text.Encoding.Unicode.GetString(keyVal);

            // Each pass feeds its output into the next, undoing three layers in order.
            for (int i = 0; i <= 2; i++) {
                tRPKsub = crypto.RSADecryptor(tRPKsub, cek);
            }

            // Turns the #a#, #b# and #c# markers back into an escaped quote, an escaped backslash
            // and an apostrophe before JSON parsing.
            mRPKsub = tRPKsub.Replace("#a#", "\\\"").Replace("#b#", "\\\\").Replace("#c#", "'");
            PK_IV = Newtonsoft.Json.JsonConvert.DeserializeObject<CDOCK>(mRPKsub);
        }

        static string EK1()
        {
            // RSA key placeholder
            byte[] keyVal = { };
            int index;
            for (index = 0; !(index > (keyVal.Length - 1)); index = index + 1) {
                keyVal[index] = (byte)(keyVal[index] >> 1);
            }

            // Skips the first 122 characters and strips every ╎ separator.
            return System.Text.Encoding.Unicode.GetString(keyVal).Substring(122).Replace("╎", "");
        }

        static string EK2()
        {
            // RSA key placeholder
            byte[] keyVal = { };
            int index;
            for (index = 0; !(index > (keyVal.Length - 1)); index = index + 1) {
                keyVal[index] = (byte)(keyVal[index] >> 1);
            }

            return System.Text.Encoding.Unicode.GetString(keyVal).Substring(122).Replace("╎", "");
        }

        public static string RPK()
        {
            if (PK_IV == null) { Buile(); }
            return PK_IV.RPK;
        }

        public static string RIV()
        {
            if (PK_IV == null) { Buile(); }
            return PK_IV.RIV;
        }

        public static string DPK()
        {
            if (PK_IV == null) { Buile(); }
            return PK_IV.DPK;
        }

        public static string DIV()
        {
            if (PK_IV == null) { Buile(); }
            return PK_IV.DIV;
        }

    }
}
