/*
 * Loads compiled .resources files from a folder under the application base into one string
 * dictionary and keeps it in static fields for key lookups. GetGlobalResValue serves lookups from
 * that cache. It calls GetGlobalResourceDictionary when nothing is cached or the cache was built
 * for another language or directory. That method finds the matching files and ranks them by a
 * numeric suffix. It then reads each file with ReadResourceFile and folds them together with
 * MergeResourceDictionary, so for each key the highest-ranked file supplies the value.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Text;
using System.Resources;
using System.IO;
using System.Linq;

namespace velvaNex.Base
{
    class ResourceFileHanlder
    {
        /// <summary>
        /// Set to true only after a completed load. If the directory is missing, the load returns
        /// before this is set, so GetGlobalResValue tries to reload on every call.
        /// </summary>
        internal static bool gLoadResurceFileFlag = false;
        /// <summary>
        /// Merged dictionary from the last completed load; GetGlobalResValue reads from it.
        /// </summary>
        internal static Dictionary<string, string> gResourceDictionary = new Dictionary<string, string>();
        /// <summary>
        /// Together with gResourceDir, records the language and directory of the cached load. A
        /// request with any other value, null included, triggers a reload.
        /// </summary>
        internal static string gLanguageMode = "";
        internal static string gResourceDir = "";
        /// <summary>
        /// 读取指定的.resource资源文件，并且返回一个字典
        /// </summary>
        /// <param name="ResourceFilePath">文件路径</param>
        /// <param name="TranslateValueTo_CHS">是否转化为简体中文</param>
        public static Dictionary<string, string> ReadResourceFile(string ResourceFilePath, bool TranslateValueTo_CHS = false)
        {
            // Keys and values are stored as their ToString text, so a non-string resource becomes
            // its type's string form.
            Dictionary<string, string> DestResourceFileDictionary = new Dictionary<string, string>();
            try
            {
                ResourceReader rr = new ResourceReader(ResourceFilePath);
                IDictionaryEnumerator Enumerator = rr.GetEnumerator();
                Encoding objGB2312 = Encoding.GetEncoding("gb2312");
                Encoding objBIG5 = Encoding.GetEncoding("big5");

                while (Enumerator.MoveNext())
                    DestResourceFileDictionary.Add(Enumerator.Key.ToString(), Enumerator.Value.ToString());

                rr.Close();
            }
            catch (Exception)
            {
                throw;
            }

            return DestResourceFileDictionary;

        }
        /// <summary>
        /// 字典数据排序.按照字典key进行排序
        /// </summary>
        public static Dictionary<string, string> SortResourceDictionary(ref Dictionary<string, string> oSource)
        {
            // Builds a new dictionary by inserting keys in ascending order under the default
            // string comparer. oSource is only read, even though it is passed by ref.
            Dictionary<string, string> DestResourceDictionay = new Dictionary<string, string>();

            try
            {
                List<string> keys = new List<string>(oSource.Keys);
                keys.Sort();
                foreach (string key in keys)
                    DestResourceDictionay.Add(key, oSource[key]);
            }
            catch (Exception)
            {

                throw;
            }

            return DestResourceDictionay;
        }
        /// <summary>
        /// 合并字典
        /// </summary>
        public static bool MergeResourceDictionary(ref Dictionary<string, string> oSource, ref Dictionary<string, string> oRefenence)
        {
            // Entries of oRefenence are added only for keys that oSource lacks, so values already
            // in oSource win. oSource is changed in place, and the result is true whenever the
            // loop completes.
            bool MergeResourceDictionary = false;
            try
            {
                foreach (KeyValuePair<string, string> item in oRefenence)
                {
                    if (!oSource.ContainsKey(item.Key))
                        oSource.Add(item.Key, item.Value);
                }
                MergeResourceDictionary = true;
            }
            catch (Exception)
            {
                throw;
            }

            return MergeResourceDictionary;
        }
        /// <summary>
        /// 获取全局的资源文件
        /// </summary>
        /// <param name="pLanguageMode">语言模式</param>
        /// <param name="resourceDir">资源目录</param>
        public static Dictionary<string, string> GetGlobalResourceDictionary(string pLanguageMode, string resourceDir)
        {
            Dictionary<string, string> ret = new Dictionary<string, string>();
            string ResourceDir = "";
            // The base name is "mesresource." plus the language: "zh-CN" gives
            // "mesresource.zh-CN", and an empty or null language gives "mesresource.en".
            string ResourceFile = "mesresource";
            string[] sResourceFile;
            string[] sLanguageMode;

            double b;
            string c;
            try
            {
                if (!string.IsNullOrEmpty(pLanguageMode))
                    ResourceFile = ResourceFile + "." + pLanguageMode;
                else
                    ResourceFile += ".en";

                // The directory is relative to the application base. If it does not exist, an
                // empty dictionary is returned and the static cache is left unchanged.
                ResourceDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, resourceDir);
                if (!Directory.Exists(ResourceDir))
                    return ret;
                string TempFile = "";
                string TempLanguageMode = "";
                // Matches the plain file and suffixed variants such as
                // "mesresource.en.resources01". The descending name order is only the starting
                // order for the sort below.
                foreach (string file in Directory.GetFiles(ResourceDir, ResourceFile + ".resources*").OrderByDescending(x => x))
                {
                    // suffixStart - 1 is the index of the dot after the language part. suffixLength is the
                    // length of the remainder, so sLanguageCode is ".resources" plus any suffix.
                    int suffixStart = ResourceDir.Length + 1 + ResourceFile.Length + 1;
                    int suffixLength = file.Length - (ResourceDir.Length + 1 + ResourceFile.Length);
                    string sLanguageCode = file.Substring(suffixStart - 1, suffixLength);
                    // The plain file gets priority 0.5, which ranks it below any suffixed file
                    // with a number of 1 or more.
                    if (sLanguageCode == ".resources")
                    {
                        TempFile = TempFile + "|" + file;
                        TempLanguageMode = TempLanguageMode + "|" + "0.5";
                        continue;
                    }
                    else
                        sLanguageCode = sLanguageCode.Substring(sLanguageCode.Length - 2, 2);
                    // Only the last two characters of the suffix count. ".resources01" gives "01",
                    // prefix "0", priority 1. ".resources5" gives "s5", whose prefix matches the
                    // uppercase "S" test, priority 5. ".resources12" gives priority 12.
                    string sLanguageCodePrefix = sLanguageCode.Substring(0, 1);
                    string sLanguageCodeSuffix = sLanguageCode.Substring(1, 1);

                    TempFile = TempFile + "|" + file;
                    if (sLanguageCodePrefix == "0")
                        TempLanguageMode = TempLanguageMode + "|" + sLanguageCodeSuffix;
                    else if (sLanguageCodePrefix.ToUpper() == "S")
                        TempLanguageMode = TempLanguageMode + "|" + sLanguageCodeSuffix;
                    else
                        TempLanguageMode = TempLanguageMode + "|" + sLanguageCode;

                }
                if (TempFile != "")
                    TempFile = TempFile.Substring(1);
                if (TempLanguageMode != "")
                    TempLanguageMode = TempLanguageMode.Substring(1);

                sResourceFile = TempFile.Split(new char[] { '|' }, StringSplitOptions.RemoveEmptyEntries);
                sLanguageMode = TempLanguageMode.Split(new char[] { '|' }, StringSplitOptions.RemoveEmptyEntries);

                //冒泡排序
                for (int i = 0; i <= sLanguageMode.Length - 2; i++)
                {
                    for (int j = i + 1; j <= sLanguageMode.Length - 1; j++)
                    {
                        // Exchange sort into descending priority that swaps the file names in step
                        // so the pairing holds. For example, priorities [0.5, 1, 5] end as [5, 1,
                        // 0.5].
                        if (Convert.ToDouble(sLanguageMode[i]) < Convert.ToDouble(sLanguageMode[j]))
                        {
                            b = Convert.ToDouble(sLanguageMode[i]);
                            sLanguageMode[i] = sLanguageMode[j];
                            sLanguageMode[j] = b.ToString();
                            c = sResourceFile[i];
                            sResourceFile[i] = sResourceFile[j];
                            sResourceFile[j] = c;
                        }
                    }
                }

                // Files are read from the highest priority down. Because the merge keeps keys
                // already present, a key found in several files takes its value from the
                // highest-priority one.
                for (int i = 0; i <= sLanguageMode.Length - 1; i++)
                {
                    Dictionary<string, string> dicNextResourceFile = new Dictionary<string, string>();
                    if (ret.Count.Equals(0))
                        ret = ReadResourceFile(sResourceFile[i]);
                    else
                    {
                        dicNextResourceFile = ReadResourceFile(sResourceFile[i]);
                        MergeResourceDictionary(ref ret, ref dicNextResourceFile);
                    }
                }
                // The cache is stored with the requested language and directory so
                // GetGlobalResValue can tell when to reload.
                gLoadResurceFileFlag = true;
                gResourceDictionary = ret;
                gLanguageMode = pLanguageMode;
                gResourceDir = resourceDir;
                return ret;

            }
            catch (Exception)
            {
                throw;
            }

        }
        /// <summary>
        /// 根据传入的PairKey参数，返回相应配对字典的值信息
        /// </summary>
        /// <param name="PairKey">配对键</param>
        /// <param name="LanguageMode">地区语言类型zh-CN(中文简体)，zh-TW(中文繁体)，EN(英文)</param>
        /// <param name="resourceDir">资源目录</param>
        public static string GetGlobalResValue(string PairKey, string LanguageMode, string resourceDir)
        {
            string ret = string.Empty;
            try
            {
                // Reloads when nothing is cached or the request names another language or
                // directory. A reload replaces the whole cache, so alternating between languages
                // rereads the files each time.
                if (!gLoadResurceFileFlag || gLanguageMode != LanguageMode || gResourceDir != resourceDir)
                    GetGlobalResourceDictionary(LanguageMode, resourceDir);

                // A missing key and a key with an empty value both return string.Empty. Errors
                // during loading propagate to the caller.
                if (gResourceDictionary.ContainsKey(PairKey) && !string.IsNullOrEmpty(gResourceDictionary[PairKey]))
                    ret = gResourceDictionary[PairKey];
            }
            catch (Exception)
            {
                throw;
            }

            return ret;
        }
    }
}
