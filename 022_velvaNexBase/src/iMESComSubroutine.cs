/*
 * Static helpers for parsing, formatting and translating text values. CDate_EAI parses compact
 * timestamp strings, while IsBoolean and funTransVarFormat turn values into normalized text, and
 * iMES_Format_Date renders dates. TranslateMsg replaces each [%KEY%] marker through
 * ResourceFileHanlder's cached lookup. Translate_iMESCode instead reads a separate msg_name
 * resource file on every call. GetInnerException unwraps nested exceptions.
 */
using Microsoft.VisualBasic;
using System;
using System.IO;
using System.Resources;
using System.Text;

namespace velvaNex.Base
{
    public static class iMESComSubroutine
    {
        /// <summary>
        /// 将EAI日期格式字符转为datetime类型,格式参考 MES标准信息接口的使用说明及报文格式 的3.1.5.3:
        /// EAI日期时间格式转换
        /// EAI 日期时间类型的表达方法为：文本字符串型，长度共计为17位，
        /// 表达为YYYYMMDDHH24MISSFFF（YY表示年、MM 表示月，
        /// DD表示日，HH24 表示小时24小时制，MI 表示分钟，SS 表示秒，FFF 表示毫秒数）
        /// </summary>
        /// <param name="Value">EAI日期字符串,格式为YYYYMMDDHH24MISSFFF</param>
        /// <param name="datDefault">默认日期</param>
        public static DateTime CDate_EAI(string Value, DateTime datDefault = new DateTime())
        {
            string sDateString = "";
            DateTime dDate = datDefault;
            try
            {
                // A null Value throws here; a value shorter than eight characters returns
                // datDefault unchanged.
                if (Value.Length < 8) { return dDate; }
                //日期(0-7)
                sDateString = Value.Substring(0, 4) + "/" + Value.Substring(4, 2) + "/" + Value.Substring(6, 2);

                //时间(8-13)
                if (Value.Length < 14) { return Convert.ToDateTime(sDateString); }
                sDateString = sDateString
                                 + " "
                                 + Value.Substring(8, 2) + ":" + Value.Substring(10, 2) + ":" + Value.Substring(12, 2);

                //毫秒(14-16)
                if (Value.Length < 17) { return Convert.ToDateTime(sDateString); }
                sDateString = sDateString + "." + Value.Substring(14, 3);
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // The finally block also runs on the early returns, converting sDateString again.
                // Those returns have already fixed their value, so only the full 17-character path
                // returns the dDate set here.
                if (sDateString != "")
                    dDate = Convert.ToDateTime(sDateString);
            }

            return dDate;
        }

        /// <summary>
        /// EAI20190415增加判断是否为布尔数据类型方法
        /// </summary>
        /// <param name="strBoolean">参数</param>
        /// <param name="strBooleanValue">通过输出参数,返回true或false数据</param>
        /// <returns>True/False判断在合规范围</returns>
        public static bool IsBoolean(string strBoolean, ref string strBooleanValue)
        {
            bool ReturnValue = false;
            if (strBoolean == "") ReturnValue = false;
            else
            {
                // Input is trimmed and uppercased before comparing, so " yes " and "On" are
                // accepted. The recognized set is Y/N, T/F, YES/NO, TRUE/FALSE, ON/OFF and the
                // Chinese yes/no characters.
                if ((Strings.Trim(Strings.UCase(strBoolean)) != "Y" && Strings.Trim(Strings.UCase(strBoolean)) != "N" &&
                     Strings.Trim(Strings.UCase(strBoolean)) != "T" && Strings.Trim(Strings.UCase(strBoolean)) != "F" &&
                     Strings.Trim(Strings.UCase(strBoolean)) != "YES" && Strings.Trim(Strings.UCase(strBoolean)) != "NO" &&
                     Strings.Trim(Strings.UCase(strBoolean)) != "TRUE" && Strings.Trim(Strings.UCase(strBoolean)) != "FALSE" &&
                     Strings.Trim(Strings.UCase(strBoolean)) != "是" && Strings.Trim(Strings.UCase(strBoolean)) != "否" &&
                     Strings.Trim(Strings.UCase(strBoolean)) != "ON" && Strings.Trim(Strings.UCase(strBoolean)) != "OFF"))
                {
                    // Unrecognized text returns false and leaves strBooleanValue as it was, so
                    // callers check the return value before reading it.
                    ReturnValue = false;
                }
                else
                {
                    if ((Strings.Trim(Strings.UCase(strBoolean)) == "Y") ||
                        (Strings.Trim(Strings.UCase(strBoolean)) == "T") ||
                        (Strings.Trim(Strings.UCase(strBoolean)) == "YES") ||
                        (Strings.Trim(Strings.UCase(strBoolean)) == "TRUE") ||
                        (Strings.Trim(Strings.UCase(strBoolean)) == "是") ||
                        (Strings.Trim(Strings.UCase(strBoolean)) == "ON"))
                    {
                        // The return value only says the text was recognized; the meaning goes out
                        // through strBooleanValue. For example, "N" returns true with
                        // strBooleanValue set to "False".
                        ReturnValue = true;
                        strBooleanValue = "True";
                    }
                    else
                    {
                        ReturnValue = true;
                        strBooleanValue = "False";
                    }
                }
            }
            return ReturnValue;
        }

        /// <summary>
        /// 转换数字类型数据
        /// </summary>
        /// <param name="objSource">源对象</param>
        /// <param name="FormatString">格式化字符串</param>
        public static string funTransVarFormat(object objSource, string FormatString = "")
        {
            string ReturnValue = "";
            // GetType runs outside the try, so a null objSource throws instead of returning "".
            Type objSourceType = objSource.GetType();

            try
            {
                // Set before the switch so that any failure inside the try keeps the plain
                // ToString text. For example, double.NaN makes Convert.ToDecimal throw, and the
                // method returns "NaN".
                ReturnValue = objSource.ToString();
                switch (objSourceType.FullName)
                {
                    case "System.DateTime":
                        ReturnValue = FormatString != "" ? Convert.ToDateTime(objSource).ToString(FormatString) : Convert.ToDateTime(objSource).ToString();
                        break;
                    case "System.Int16":
                    case "System.Int32":
                    case "System.Int64":
                    case "System.UInt16":
                    case "System.UInt32":
                    case "System.UInt64":
                    case "System.Double":
                    case "System.Single":
                        // Integer and floating-point values pass through decimal before
                        // formatting. Decimal itself and all other types take the default branch,
                        // which ignores FormatString.
                        ReturnValue = FormatString != "" ? Convert.ToDecimal(objSource).ToString(FormatString) : Convert.ToDecimal(objSource).ToString();
                        break;
                    default:
                        break;
                }
            }
            catch (Exception)
            {

            }

            return ReturnValue;
        }


        public static string iMES_Format_Date(DateTime ObjDate, string DataBaseType = null)
        {
            string v_str_return = string.Empty;
            // A null DataBaseType becomes "oracle". Both branches use the same pattern, so the
            // output does not depend on DataBaseType.
            if (DataBaseType == null) DataBaseType = "oracle";
            string v_format_string = string.Empty;
            v_format_string = "yyyy/MM/dd HH:mm:ss";
            if (DataBaseType != "oracle") v_str_return = Strings.Format(ObjDate, v_format_string);
            else v_str_return = Strings.Format(ObjDate, v_format_string);

            return v_str_return;
        }
        /// <summary>
        /// 翻译含有[%%]标记的字符为指定的语言
        /// </summary>
        public static string TranslateMsg(string Message, string LanguageMode, string resourceDir)
        {
            // An empty LanguageMode becomes "en", which is also the file
            // GetGlobalResourceDictionary picks for an empty language.
            if (string.IsNullOrEmpty(LanguageMode)) LanguageMode = "en";
            string DestStr = "";
            string key = "";
            string Value = "";
            // Positions are 1-based for the VB Strings functions. InStr returns 0 when nothing is
            // found, and that ends the loop.
            int IndexBegin = 1; //匹配开始位置
            int IndexFirst = 1;
            int IndexLast;
            int lengthLast;
            int indexLastBegin;
            if (Strings.InStr(Message, "[%", Microsoft.VisualBasic.CompareMethod.Text) > 0)
            {
                // Each pass copies the literal text from IndexBegin up to a marker, appends the
                // translated key and moves IndexBegin past the closing "%]". For "Err [%abc%] x",
                // "[%" is at 5 and "%]" at 10, so "Err " is copied, "ABC" is looked up, IndexBegin
                // becomes 12 and the next pass appends " x".
                while (IndexFirst != 0)
                {
                    IndexFirst = Strings.InStr(IndexBegin, Message, "[%", Microsoft.VisualBasic.CompareMethod.Text);
                    if (IndexFirst == 0)
                    {
                        DestStr = DestStr + Strings.Mid(Message, IndexBegin);
                    }
                    else
                    {
                        IndexLast = Strings.InStr(IndexFirst + 2, Message, "%]", Microsoft.VisualBasic.CompareMethod.Text);
                        // An opening marker with no closing one sends the rest of the message
                        // through unchanged.
                        if (IndexLast == 0)
                        {
                            DestStr = DestStr + Strings.Mid(Message, IndexBegin);
                            IndexFirst = 0;
                        }
                        else
                        {
                            lengthLast = Strings.InStr(IndexFirst + 2, Message, "[%", Microsoft.VisualBasic.CompareMethod.Text);
                            // No other "[%" lies between this opener and the closing "%]", so the
                            // text between them is the key.
                            if (lengthLast == 0 || lengthLast > IndexLast) //没有发现后面的[%
                            {
                                DestStr = DestStr + Strings.Mid(Message, IndexBegin, IndexFirst - IndexBegin);
                                key = Strings.Mid(Message, IndexFirst + 2, IndexLast - IndexFirst - 2);
                                try
                                {
                                    // Keys are uppercased before the lookup, so they match only
                                    // upper-case resource keys. A lookup error falls back to the
                                    // key text, and an empty result also puts the key in the
                                    // output.
                                    Value = ResourceFileHanlder.GetGlobalResValue(key.ToUpper(), LanguageMode, resourceDir);
                                }
                                catch (Exception)
                                {
                                    Value = key;
                                }

                                if (Value == "")
                                {
                                    DestStr = DestStr + key;
                                }
                                else
                                {
                                    DestStr = DestStr + Value;
                                }
                                IndexBegin = IndexLast + 2;
                            }
                            else
                            {
                                // Another "[%" comes before the closing "%]", so InStrRev picks
                                // the opener nearest to it, and only that pair forms the key;
                                // earlier openers are copied as literal text. For example, "a [%b
                                // [%c%]" gives "a [%b " followed by the translation of "C".
                                indexLastBegin = Strings.InStrRev(Message, "[%", IndexLast, Microsoft.VisualBasic.CompareMethod.Text);
                                DestStr = DestStr + Strings.Mid(Message, IndexBegin, indexLastBegin - IndexBegin);
                                key = Strings.Mid(Message, indexLastBegin + 2, IndexLast - indexLastBegin - 2);
                                try
                                {
                                    Value = ResourceFileHanlder.GetGlobalResValue(key.ToUpper(), LanguageMode, resourceDir);
                                }
                                catch (Exception)
                                {
                                    Value = key;
                                }

                                if (Value == "")
                                {
                                    DestStr = DestStr + key;
                                }
                                else
                                {
                                    DestStr = DestStr + Value;
                                }
                                IndexBegin = IndexLast + 2;
                            }


                        }
                    }
                }
            }
            else
            {
                DestStr = Message;
            }
            return DestStr;
        }

        public static string Translate_iMESCode(string code, string language = "en", string resourceDir = "Resource")
        {
            string ResourceFile = ".resources";
            string ResourceFile_Name;
            string resourcePath;
            string getResourcePath;
            string resValue = code;
            try
            {
                if (string.IsNullOrEmpty(language)) language = "en";
                if (string.IsNullOrEmpty(resourceDir)) resourceDir = "Resource";
                // Reads "msg_name.<language>.resources" under the given directory on every call,
                // without caching. With the defaults, the path is Resource/msg_name.en.resources
                // under the application base.
                resourcePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, resourceDir);
                ResourceFile_Name = ("msg_name." + language + ResourceFile);
                getResourcePath = Path.Combine(resourcePath, ResourceFile_Name);
                if (File.Exists(getResourcePath))
                {
                    using (FileStream fileStream = new FileStream(getResourcePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                    {
                        using (ResourceSet resourceSet = new ResourceSet(fileStream))
                        {
                            // A code that is absent from the file makes GetString return null, so
                            // the result falls back to the code.
                            resValue = resourceSet.GetString(code) ?? code;
                        }
                    }

                }
            }
            catch (Exception)
            {

            }
            // A missing file, or any error while reading, returns code unchanged. That includes a
            // key whose resource is not a string.
            return resValue;

        }
        /// <summary>
        /// 获取最后一个InnerException,可能为自身
        /// </summary>
        public static Exception GetInnerException(Exception ex)
        {
            // Follows InnerException down to the innermost exception. An exception with no inner
            // exception returns itself, and a null ex throws.
            Exception result = ex;
            while (result.InnerException != null)
            {
                result = result.InnerException;
            }
            return result;
        }
    }
}
