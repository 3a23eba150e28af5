/*
 * Turns chart option objects into JavaScript object-literal text by reflection.
 * Property2Dictionary reads each property's SerializationAttribute. SetValue then places the
 * result under the attribute's dotted key path in nested dictionaries, and Value2JavaScriptString
 * picks the formatter. The formatter is the public static method here whose name matches the
 * attribute's SerializationType member, called with (value, setting). Each formatter returns
 * finished script text, a dictionary or list for further rendering, or boolean false meaning the
 * key is left out. Dictionary2JavaScriptString finally renders the whole structure, so a new
 * SerializationType member needs a same-named method here to have any output.
 */
using iMESChart.Design;
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Drawing;
using System.Reflection;

namespace iMESChart
{
    internal static class Common
    {
        /// <summary>
        /// Shared with ISerialization, which uses it to choose the properties it caches.
        /// </summary>
        public static Type _Attribute = typeof(SerializationAttribute);

        /// <summary>
        /// Builds one level of option structure for obj: each property with an enabled, non-notuse
        /// attribute adds one entry under its Key, and a property whose formatter returns false
        /// adds no key. The same setting dictionary is handed unchanged to every formatter.
        /// </summary>
        public static Dictionary<string, object> Property2Dictionary(PropertyInfo[] props, object obj, Dictionary<string, object> setting)
        {
            Dictionary<string, object> dic = new Dictionary<string, object>();
            try
            {
                foreach (var item in props)
                {
                    try
                    {
                        SerializationAttribute attr = item.GetCustomAttribute(_Attribute) as SerializationAttribute;
                        // Properties without the attribute are skipped here as well, so callers
                        // may pass an unfiltered property list.
                        if (attr == null || !attr.AutoSerialization || attr.SerializationType == SerializationType.notuse)
                            continue;
                        // Copied to a local because SetValue consumes the key through ref, leaving
                        // only its last segment in it.
                        string key = attr.Key;
                        SetValue(dic, ref key, item, obj, setting);
                    }
                    catch (Exception ex)
                    {
                        // Wrapping with the property name shows which property failed; the first
                        // error stays as the inner exception.
                        throw new Exception(item.Name + " error", ex);
                    }
                }
                //完成当前属性的转换，返回
                return dic;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// 设置属性值
        /// </summary>
        public static void SetValue(Dictionary<string, object> dic, ref string key, PropertyInfo p, object sender, Dictionary<string, object> setting)
        {
            try
            {
                // A dotted key moves down one segment per call and creates missing intermediate
                // dictionaries, so "label.normal.show" ends as dic["label"]["normal"]["show"].
                // Sibling keys with the same prefix share those created dictionaries.
                if (key.Contains('.'))
                {
                    string parkey = key.Substring(0, key.IndexOf("."));
                    if (!dic.ContainsKey(parkey)) dic[parkey] = new Dictionary<string, object>();
                    key = key.Substring(key.IndexOf(".") + 1, key.Length - key.IndexOf(".") - 1);
                    SetValue(dic[parkey] as Dictionary<string, object>, ref key, p, sender, setting);
                }
                else
                {
                    var jsString = Value2JavaScriptString(p, sender, setting);
                    // Any bool result is the formatters' omit signal; real booleans come back as
                    // the strings "true" or "false", so they are still written.
                    if (!(jsString is bool))
                        dic[key] = jsString;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// The formatter is found by name only, from the attribute's SerializationType member, and
        /// gets the property's current value. A member with no matching method yields false, so the
        /// property is dropped. The attribute is assumed present, which holds for calls from
        /// Property2Dictionary.
        /// </summary>
        public static object Value2JavaScriptString(PropertyInfo p, object sender, Dictionary<string, object> setting)
        {
            try
            {
                SerializationAttribute attr = p.GetCustomAttribute(_Attribute) as SerializationAttribute;
                MethodInfo method = typeof(Common).GetMethod(attr.SerializationType.ToString());
                if (method == null) return false;
                return method.Invoke(null, new object[] { p.GetValue(sender), setting });
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// Appends the structure to js as object-literal text, with unquoted keys and values
        /// written as stored. Nested calls pass firstLevel false so an inner object ends with a
        /// comma like any other value, and the last entry's comma is trimmed before the closing
        /// brace. For example {a:"1", b:{c:"'x'"}} becomes {a:1,b:{c:'x'}}, and an empty dictionary
        /// gives {}.
        /// </summary>
        public static void Dictionary2JavaScriptString(Dictionary<string, object> jsStructure, ref string js, bool firstLevel)
        {
            js += "{";
            try
            {
                foreach (var item in jsStructure.Keys)
                {
                    js += item + ":";
                    if (jsStructure[item] is Dictionary<string, object>)
                    {
                        Dictionary2JavaScriptString(jsStructure[item] as Dictionary<string, object>, ref js, false);
                    }
                    else if (jsStructure[item] is List<Dictionary<string, object>>)
                    {
                        // A list of dictionaries, as isList returns, becomes an array of object
                        // literals; the comma after the last object is trimmed before the closing
                        // bracket.
                        js += "[";
                        foreach (var p in jsStructure[item] as List<Dictionary<string, object>>)
                        {
                            Dictionary2JavaScriptString(p, ref js, false);
                        }
                        js = js.Trim(',');
                        js += "],";
                    }
                    else
                    {
                        // Plain values are expected to be finished script text from a formatter,
                        // so nothing is quoted or escaped here.
                        js += jsStructure[item] + ",";
                    }
                }
                js = js.TrimEnd(',');
                js += "}";
                if (!firstLevel) js += ",";
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Produces a script call expression rather than data: index 2 with no DataSourceDataCount
        /// gives getData(2,10000,'X'), where X is the ChartType member name.
        /// </summary>
        public static string BigDataJS(Dictionary<string, object> setting, int index, ChartType type)
        {
            uint dataLength = 10000;
            try
            {
                // A count that cannot be converted, such as a negative or non-numeric value, is
                // ignored and the default 10000 is kept.
                if (setting.ContainsKey("DataSourceDataCount")) dataLength = Convert.ToUInt32(setting["DataSourceDataCount"]);
            }
            catch (Exception)
            {

            }
            return "getData(" + index + "," + dataLength + ",'" + type + "')";
        }

        /// <summary>
        /// Null and empty strings are omitted; any other string becomes a single-quoted literal, so
        /// it's becomes 'it\'s'.
        /// </summary>
        public static object isString(string val, Dictionary<string, object> setting)
        {
            if (string.IsNullOrEmpty(val)) return false;
            return "'" + Escape(val) + "'";
        }

        /// <summary>
        /// Text for a single-quoted script string: backslashes, quotes and line breaks escaped.
        /// </summary>
        internal static string Escape(string val)
        {
            // Backslashes are doubled first so the backslashes added for quotes and line breaks
            // are not doubled again: a'b becomes a\'b, not a\\'b.
            return val.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n");
        }

        public static object isString_Func(string val, Dictionary<string, object> setting)
        {
            if (string.IsNullOrEmpty(val)) return false;
            // Text starting exactly with function( is taken as script code and written raw;
            // "function (" with a space is still quoted.
            if (val.StartsWith("function(")) return val;
            return "'" + Escape(val) + "'";
        }

        public static object isEnum(Enum val, Dictionary<string, object> setting)
        {
            // The notuse member is omitted; others are written as their quoted member name.
            if (val.ToString() == "notuse") return false;
            return "'" + val.ToString() + "'";
        }

        public static object isNumber(object val, Dictionary<string, object> setting)
        {
            // int.MinValue serves as the unset marker, so it and non-numeric values, null
            // included, are omitted; other numbers are written with ToString.
            if (!val.IsNumericType() || Convert.ToDouble(val) == int.MinValue)
                return false;
            return val.ToString();
        }
        public static object isNumber_Positive(object val, Dictionary<string, object> setting)
        {
            // Zero is kept; only negative values are omitted.
            if (!val.IsNumericType() || Convert.ToDouble(val) < 0)
                return false;
            return val.ToString();
        }
        public static object isNumber_0To1(object val, Dictionary<string, object> setting)
        {
            // Both ends are inclusive: 0 and 1 are written, 1.01 is omitted.
            if (!val.IsNumericType() || Convert.ToDouble(val) < 0 || Convert.ToDouble(val) > 1)
                return false;
            return val.ToString();
        }
        public static object isNumber_1To(object val, Dictionary<string, object> setting)
        {
            // 1 is kept and 0.5 is omitted.
            if (!val.IsNumericType() || Convert.ToDouble(val) < 1)
                return false;
            return val.ToString();
        }
        public static object isSize(Size val, Dictionary<string, object> setting)
        {
            // Only the all-zero size is omitted, so Size(0,5) is still written as [0,5].
            if (val == Size.Empty)
                return false;
            return "[" + val.Width + "," + val.Height + "]";
        }
        public static object isSizeF(SizeF val, Dictionary<string, object> setting)
        {
            if (val == SizeF.Empty)
                return false;
            return "[" + val.Width + "," + val.Height + "]";
        }
        public static object isPoint(Point val, Dictionary<string, object> setting)
        {
            // Same rule as the sizes: only (0,0) is omitted.
            if (val == Point.Empty)
                return false;
            return "[" + val.X + "," + val.Y + "]";
        }
        public static object isPointF(PointF val, Dictionary<string, object> setting)
        {
            if (val == PointF.Empty)
                return false;
            return "[" + val.X + "," + val.Y + "]";
        }

        public static object isPointF_Value(PointF val, Dictionary<string, object> setting)
        {
            // Unlike isPointF, (0,0) is written; the point is omitted only when both coordinates
            // equal int.MinValue, so (int.MinValue,3) is kept.
            if (val.X == int.MinValue && val.Y == int.MinValue)
                return false;
            return "[" + val.X + "," + val.Y + "]";
        }
        public static object isBool(bool val, Dictionary<string, object> setting)
        {
            // Never omitted: false comes back as the string "false", which SetValue does not treat
            // as the omit signal.
            return val.ToString().ToLower();
        }
        public static object isBool_Nul(bool? val, Dictionary<string, object> setting)
        {
            // Null is omitted; true and false are written in lower case.
            if (!val.HasValue)
                return false;
            return val.ToString().ToLower();
        }
        /// <summary>
        /// Plain elements build one array string: numbers bare, nulls as '', strings and other
        /// objects quoted and escaped, so [1,"a",null] gives [1,'a','']. If any element is an
        /// ISerialization, the result is instead the list of those elements' structures only, and
        /// the text built for the others is dropped. An empty sequence is omitted.
        /// </summary>
        public static object isList(IEnumerable val, Dictionary<string, object> setting)
        {//echarts至少需要一个中括号包裹，所以无法忽略。返回string
            if (val == null) return false;
            string jsstring = "[";
            bool haveValue = false;
            List<Dictionary<string, object>> lst = new List<Dictionary<string, object>>();
            foreach (var item in val)
            {
                haveValue = true;
                if (item is string)
                    jsstring += "'" + Escape(item.ToString()) + "',";
                else if (item.IsNumericType()) jsstring += item.ToString() + ",";
                else if (item is ISerialization)
                    lst.Add((item as ISerialization).Structured(setting));
                else if (item == null) jsstring += "'',";
                else jsstring += "'" + Escape(item.ToString()) + "',";
            }
            if (!haveValue) return false;
            jsstring = jsstring.TrimEnd(',');
            jsstring += "]";
            // Returning the list lets Dictionary2JavaScriptString render each element as a nested
            // object.
            if (lst.Count > 0) return lst;
            return jsstring;
        }

        /// <summary>
        /// Same element rules as isList, but ISerialization elements are serialized inline to
        /// object-literal text, so the result is always one string such as [{a:1},'x'].
        /// </summary>
        public static object isList_Serialization(IEnumerable val, Dictionary<string, object> setting)
        {
            //echarts至少需要一个中括号包裹，所以无法忽略。返回string
            if (val == null)
                return false;
            string jsstring = "[";
            bool haveValue = false;
            foreach (var item in val)
            {
                haveValue = true;
                if (item is string) jsstring += "'" + Escape(item.ToString()) + "',";
                else if (item.IsNumericType()) jsstring += item.ToString() + ",";
                else if (item is ISerialization) jsstring += (item as ISerialization).Serialization(setting) + ",";
                else if (item == null) jsstring += "'',";
                else jsstring += "'" + Escape(item.ToString()) + "',";
            }
            if (!haveValue) return false;
            jsstring = jsstring.TrimEnd(',');
            jsstring += "]";
            return jsstring;
        }

        /// <summary>
        /// Null and non-ISerialization values are omitted. A public Show property reading false
        /// omits the whole object, while objects without Show are always structured.
        /// </summary>
        public static object isStructuredObject(object val, Dictionary<string, object> setting)
        {//自动忽略Show属性为false的对象。不适用于list。返回Dictionary
            if (val == null || !(val is ISerialization))
                return false;
            PropertyInfo p = val.GetType().GetProperty("Show");
            // Convert.ToBoolean on a null Show value gives false, so a null Show also omits the
            // object.
            if (p != null && !Convert.ToBoolean(p.GetValue(val)))
                return false;
            return (val as ISerialization).Structured(setting);
        }

        /// <summary>
        /// Same as isStructuredObject without the Show check, so an object whose Show is false is
        /// still emitted.
        /// </summary>
        public static object isStructuredObject_UseShow(object val, Dictionary<string, object> setting)
        {//不适用于list。返回Dictionary
            if (val == null || !(val is ISerialization))
                return false;
            return (val as ISerialization).Structured(setting);
        }

        /// <summary>
        /// Returns the object's own literal text, which Dictionary2JavaScriptString writes as it
        /// is.
        /// </summary>
        public static object isSerializationObject(object val, Dictionary<string, object> setting)
        {//不适用于list。返回string
            if (val == null || !(val is ISerialization))
                return false;
            return (val as ISerialization).Serialization(setting);
        }

        /// <summary>
        /// Values above 1 are written as plain numbers, 0 to 1 as a quoted percentage and negatives
        /// are omitted: 5 gives 5, 0.25 gives '25%', 1 gives '100%'.
        /// </summary>
        public static object boundary(double val, Dictionary<string, object> setting = null)
        {//大于1返回彩虹，0到1返回大小，小于0返回false。返回object
            string jsstring = "";
            if (val >= 0)
            {
                if (val > 1) jsstring += val;
                else jsstring += "'" + val * 100 + "%'";
            }
            else
            {
                return false;
            }
            return jsstring;
        }
        public static object color_argb(Color? val, Dictionary<string, object> setting)
        {//颜色转换
            string jsstring;
            // Null and Color.Empty are omitted; Color.Transparent is not empty and is written with
            // alpha 0.
            if (!val.HasValue || val.Value.IsEmpty)
                return false;
            else
            {
                jsstring = "";
                // Alpha is scaled from 0–255 to 0–1 as a decimal, for example A=128 gives
                // 0.5019607843137254901960784314.
                jsstring += "'rgba(" + val.Value.R + "," + val.Value.G + "," + val.Value.B + "," + (decimal)val.Value.A / 255 + ")'";
                return jsstring;
            }

        }
        public static object angle_360(double val, Dictionary<string, object> setting)
        {//角度(360度)
            string jsstring = "";
            // The range is inclusive: 0 and 360 are written, while -1 and 360.5 are omitted.
            if (val < 0 || val > 360) return false;
            else
            {
                jsstring += val;
                return jsstring;
            }
        }
        public static object angle_180(double val, Dictionary<string, object> setting)
        {//角度(180度)
            string jsstring = "";
            // Inclusive 0 to 180; values outside are omitted.
            if (val < 0 || val > 180) return false;
            else
            {
                jsstring += val;
                return jsstring;
            }
        }
        public static object angle_90(double val, Dictionary<string, object> setting)
        {//角度(90度)
            string jsstring = "";
            // Inclusive 0 to 90; values outside are omitted.
            if (val < 0 || val > 90) return false;
            else
            {
                jsstring += val;
                return jsstring;
            }
        }

        /// <summary>
        /// Counts only the built-in integer and floating types: null, bool, char and strings of
        /// digits are not numeric, so "5" is quoted by the list formatters.
        /// </summary>
        private static bool IsNumericType(this object o)
        {
            if (o == null) return false;
            switch (Type.GetTypeCode(o.GetType()))
            {
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.UInt16:
                case TypeCode.UInt32:
                case TypeCode.UInt64:
                case TypeCode.Int16:
                case TypeCode.Int32:
                case TypeCode.Int64:
                case TypeCode.Decimal:
                case TypeCode.Double:
                case TypeCode.Single:
                    return true;
                default:
                    return false;
            }
        }
    }
}
