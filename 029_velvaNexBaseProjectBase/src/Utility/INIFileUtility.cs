using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// Wraps the Win32 private profile functions, so it runs only on Windows. A path without a
    /// folder is looked up in the Windows directory.
    /// </summary>
    public class INIFileUtility
    {
        /// <summary>
        /// INI檔路徑
        /// </summary>
        public string IniFilePath { get; set; }

        /// <summary>
        /// 宣告寫INI檔的API函式
        /// </summary>
        /// <param name="paramSection"></param>
        /// <param name="paramKey"></param>
        /// <param name="paramValue"></param>
        /// <param name="paramIniFilePath"></param>
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string paramSection, string paramKey, string paramValue, string paramIniFilePath);

        /// <summary>
        /// 宣告讀INI檔的API函式
        /// </summary>
        /// <param name="paramSection"></param>
        /// <param name="paramKey"></param>
        /// <param name="paramDefault"></param>
        /// <param name="paramRetVal"></param>
        /// <param name="paramVlaueSize"></param>
        /// <param name="paramIniFilePath"></param>
        /// <returns></returns>
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string paramSection, string paramKey, string paramDefault, StringBuilder paramRetVal, int paramVlaueSize, string paramIniFilePath);

        /// <summary>
        /// 從INI設定文件裡取得
        /// </summary>
        /// <param name="paramINIPath"></param>
        public INIFileUtility(string paramINIPath)
        {
            IniFilePath = paramINIPath;
        }

        /// <summary>
        /// 寫入INI檔內容
        /// </summary>
        /// <param name="paramSection">區段名稱</param>
        /// <param name="paramKey">鍵名</param>
        /// <param name="paramValue">鍵值</param>
        public void Write(string paramSection, string paramKey, string paramValue)
        {
            // The API result is ignored, so a failed write is not reported. A null value deletes
            // the key, and a null key deletes the whole section.
            WritePrivateProfileString(paramSection, paramKey, paramValue, IniFilePath);
        }

        /// <summary>
        /// 讀取INI檔內容
        /// </summary>
        /// <param name="paramSection">區段名稱</param>
        /// <param name="paramKey">鍵名</param>
        /// <returns></returns>
        public string Read(string paramSection, string paramKey)
        {
            // The buffer holds 254 characters plus the terminator, so longer values are cut off. A
            // missing key or file returns an empty string.
            StringBuilder ReturnValue = new StringBuilder(255);
            int Result = GetPrivateProfileString(paramSection, paramKey, "", ReturnValue, 255, IniFilePath);
            return ReturnValue.ToString();
        }
    }
}
