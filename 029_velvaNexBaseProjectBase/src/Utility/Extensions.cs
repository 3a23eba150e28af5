/*
 * Extension methods for range checks, JSON conversion, SQL Server paging and reflection-based
 * mapping. ToPagin wraps a query so that only one page of rows comes back. ToCount counts the rows
 * of the same query and turns that into a number of pages. Both read the page size from the
 * PageSize app setting. ToCast, ToNumber, ToDataTable, ToList and ToListByIndex use reflection to
 * copy values between objects, DataTables and lists. All of them match properties by name except
 * ToListByIndex, which matches by position.
 */
using System;
using System.Data;
using System.Linq;
using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using System.ComponentModel;
using System.Reflection;
using System.Configuration;
using velvaNex.Base.ProjectBase.Base;
using System.Data.SqlClient;
using System.Web;

namespace velvaNex.Base.ProjectBase.Utility
{


    public static class Extensions
    {
        /// <summary>
        /// int Between
        /// </summary>
        /// <param name="paramValue"></param>
        /// <param name="paramLower"></param>
        /// <param name="paramUpper"></param>
        /// <param name="paramInclusive"></param>
        /// <returns></returns>
        public static bool Between(this int paramValue, int paramLower, int paramUpper, bool paramInclusive = true)
        {
            // The range is inclusive by default: 5.Between(1, 5) is true, but 5.Between(1, 5,
            // false) is false because both ends are excluded. If paramLower is greater than
            // paramUpper, the result is always false.
            return paramInclusive ? paramLower <= paramValue && paramValue <= paramUpper : paramLower < paramValue && paramValue < paramUpper;
        }

        /// <summary>
        /// double Between
        /// </summary>
        /// <param name="paramValue"></param>
        /// <param name="paramLower"></param>
        /// <param name="paramUpper"></param>
        /// <param name="paramInclusive"></param>
        /// <returns></returns>
        public static bool Between(this double paramValue, double paramLower, double paramUpper, bool paramInclusive = true)
        {
            return paramInclusive ? paramLower <= paramValue && paramValue <= paramUpper : paramLower < paramValue && paramValue < paramUpper;
        }

        /// <summary>
        /// decimal Between
        /// </summary>
        /// <param name="paramValue"></param>
        /// <param name="paramLower"></param>
        /// <param name="paramUpper"></param>
        /// <param name="paramInclusive"></param>
        /// <returns></returns>
        public static bool Between(this decimal paramValue, decimal paramLower, decimal paramUpper, bool paramInclusive = true)
        {
            return paramInclusive ? paramLower <= paramValue && paramValue <= paramUpper : paramLower < paramValue && paramValue < paramUpper;
        }

        /// <summary>
        /// Same rule for DateTime. Values compare by ticks, so the Kind of each value plays no
        /// part.
        /// </summary>
        public static bool Between(this DateTime paramValue, DateTime paramLower, DateTime paramUpper, bool paramInclusive = true)
        {
            return paramInclusive ? paramLower <= paramValue && paramValue <= paramUpper : paramLower < paramValue && paramValue < paramUpper;
        }

        /// <summary>
        /// 字串轉Json
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="paramJson"></param>
        /// <returns></returns>
        public static T ToListByJson<T>(this string paramJson)
        {
            // Before parsing, the markers #a#, #b# and #c# are replaced with an escaped double
            // quote, an escaped backslash and an apostrophe. The result can be deserialized into
            // any type T, not only lists.
            paramJson = paramJson.Replace("#a#", "\\\"").Replace("#b#", "\\\\").Replace("#c#", "'");
            return JsonConvert.DeserializeObject<T>(paramJson);
        }

        /// <summary>
        /// Object轉Json
        /// </summary>
        /// <param name="paramObject"></param>
        /// <param name="paramNullValueHanding"></param>
        /// <param name="paramDateTimeFormat"></param>
        /// <returns></returns>
        public static string ToJsonByList(this object paramObject, bool paramNullValueHanding = true, string paramDateTimeFormat = "")
        {
            JsonSerializerSettings paramSetting = new JsonSerializerSettings();
            //是否需要過濾Null值
            if (paramNullValueHanding)
            {
                // By default, properties whose value is null are left out of the output.
                paramSetting.NullValueHandling = NullValueHandling.Ignore;
            }
            //是否需要格式化日期
            if (paramDateTimeFormat.Length > 0)
            {
                // A non-empty format, such as "yyyy/MM/dd", makes every DateTime serialize as text
                // in that format. Passing null for the format throws at the Length check above.
                paramSetting.Converters.Add(new IsoDateTimeConverter() { DateTimeFormat = paramDateTimeFormat });
            }
            return JsonConvert.SerializeObject(paramObject, Newtonsoft.Json.Formatting.None, paramSetting);
        }

        /// <summary>
        /// 執行分頁
        /// </summary>
        /// <param name="paramSql"></param>
        /// <param name="paramPageNumber"></param>
        /// <returns></returns>
        public static string ToPagin(this string paramSql, string paramPageNumber)
        {
            // The page size is read as raw text and inserted directly into the SQL. The wrapped
            // query must produce a RowNum column numbered from 1 for the range below to select
            // whole pages.
            string PageSizeConfig = ConfigurationManager.AppSettings["PageSize"];
            string PaginSql = @"
                WITH oPagin AS
                (
                    {0}
                )
                SELECT * 
                  FROM oPagin
                 WHERE RowNum BETWEEN ({1} - 1) * {2} + 1 
                                  AND {1} * {2}";
            int PageNumber = 0;
            // Page 3 with PageSize 10 selects RowNum 21 to 30. An unparsable page number leaves
            // PageNumber at 0, which gives the range -9 to 0 with PageSize 10, so no rows are
            // selected.
            int.TryParse(paramPageNumber, out PageNumber);
            return string.Format(PaginSql, paramSql, PageNumber, PageSizeConfig);
        }

        /// <summary>
        /// 計算資料分頁總數
        /// </summary>
        /// <param name="paramSql"></param>
        /// <param name="para"></param>
        /// <returns></returns>
        public static string ToCount(this string paramSql, List<IDbDataParameter> para)
        {
            // The same parameters as the inner query are passed in, so the count applies the same
            // filters.
            string PaginSql = "SELECT COUNT(1) FROM ( {0} ) Pagin";
            PaginSql = string.Format(PaginSql, paramSql);
            DBBase paramBase = new DBBase();
            DataTable paramData = paramBase.GetDataTableBySql(PaginSql, para);
            double PageSizeConfig = Convert.ToDouble(ConfigurationManager.AppSettings["PageSize"]);
            // The row count is divided by the page size and rounded up. For example, 25 rows with
            // PageSize 10 give 2.5, which rounds up to 3 and is returned as "3". Zero rows give
            // "0".
            return Convert.ToInt32(Math.Ceiling(Convert.ToDouble(paramData.Rows[0][0]) / PageSizeConfig)).ToString();
        }

        /// <summary>
        /// 兩個物件之間屬性相互轉換
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="myobj"></param>
        /// <returns></returns>
        public static T ToCast<T>(this object myobj)
        {

            Type objectType = myobj.GetType();
            Type target = typeof(T);
            // Calling this on null throws at GetType above. T must have a public parameterless
            // constructor, because CreateInstance is told to look only at public ones.
            var result = Activator.CreateInstance(target, false);

            var sourceProps = from source in objectType.GetMembers().ToList()
                    where source.MemberType == MemberTypes.Property
                    select source;
            var targetProps = from source in target.GetMembers().ToList()
                    where source.MemberType == MemberTypes.Property
                    select source;
            List<string> memberlist = targetProps.Select(a => a.Name).ToList();
            // Only properties whose names appear on both types are copied, and names are compared
            // case-sensitively. A property present on just one side is ignored.
            var members = sourceProps.Where(s => memberlist.Contains(s.Name)).ToList();

            foreach (var item in members)
            {
                PropertyInfo propertyInfo = typeof(T).GetProperty(item.Name);
                Object value = myobj.GetType().GetProperty(item.Name).GetValue(myobj, null);
                // Each value is assigned as it is, so the source property's type must be
                // assignable to the target's or SetValue throws.
                propertyInfo.SetValue(result, value, null);
            }

            return (T)result;
        }

        /// <summary>
        /// 指定屬性轉千分位
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="paramList"></param>
        /// <param name="paramProperty"></param>
        /// <returns></returns>
        public static List<T> ToNumber<T>(this List<T> paramList, List<string> paramProperty)
        {
            Type Type = null;
            PropertyInfo PI = null;
            paramList.ForEach
            (
                x =>
                {
                    Type = x.GetType();
                    foreach (var item in paramProperty)
                    {
                        PI = Type.GetProperty(item);
                        object val = PI.GetValue(x, null);
                        decimal num;
                        // A value that parses as decimal is replaced by text with two decimals and
                        // group separators. For example, 1234.5 becomes "1,234.50" under a culture
                        // that groups with commas. A value that does not parse is written back
                        // unchanged. Because text is stored, each listed property must accept a
                        // string, and a name that is not a property throws.
                        PI.SetValue(x, decimal.TryParse(Convert.ToString(val), out num) ? string.Format("{0:N2}", num) : val, null);
                    }
                }
            );

            // The same list is returned, with its elements changed in place.
            return paramList;
        }

        /// <summary>
        /// 實體轉DataTable
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="lst"></param>
        /// <returns></returns>
        public static DataTable ToDataTable<T>(this List<T> lst)
        {
            DataTable myTable = new DataTable();
            var propertys = TypeDescriptor.GetProperties(typeof(T));
            foreach (PropertyDescriptor prop in propertys)
            {
                // Nullable value types become columns of their underlying type, because DataTable
                // columns cannot be declared as Nullable<T>. Null values are stored as DBNull in
                // the row loop below.
                if (prop.PropertyType == typeof(int?))
                    myTable.Columns.Add(prop.Name, typeof(int));
                else if (prop.PropertyType == typeof(uint?))
                    myTable.Columns.Add(prop.Name, typeof(uint));
                else if (prop.PropertyType == typeof(double?))
                    myTable.Columns.Add(prop.Name, typeof(double));
                else if (prop.PropertyType == typeof(long?))
                    myTable.Columns.Add(prop.Name, typeof(long));
                else if (prop.PropertyType == typeof(ulong?))
                    myTable.Columns.Add(prop.Name, typeof(ulong));
                else if (prop.PropertyType == typeof(float?))
                    myTable.Columns.Add(prop.Name, typeof(float));
                else if (prop.PropertyType == typeof(short?))
                    myTable.Columns.Add(prop.Name, typeof(short));
                else if (prop.PropertyType == typeof(ushort?))
                    myTable.Columns.Add(prop.Name, typeof(ushort));
                else if (prop.PropertyType == typeof(DateTime?))
                    myTable.Columns.Add(prop.Name, typeof(DateTime));
                else if (prop.PropertyType == typeof(bool?))
                    myTable.Columns.Add(prop.Name, typeof(bool));
                else
                    myTable.Columns.Add(prop.Name, Nullable.GetUnderlyingType(prop.PropertyType) ?? prop.PropertyType);
            }
            foreach (var item in lst)
            {
                DataRow tempRow = myTable.NewRow();
                foreach (PropertyDescriptor prop in propertys)
                {
                    // A null property value is stored as DBNull.Value, the DataTable form of a
                    // missing value.
                    tempRow[prop.Name] = prop.GetValue(item) == null ? DBNull.Value : prop.GetValue(item);

                }
                myTable.Rows.Add(tempRow);
            }
            return myTable;
        }

        /// <summary>
        /// datatable 轉实体类
        /// </summary>
        /// <typeparam name="TResult"></typeparam>
        /// <param name="dt"></param>
        /// <returns></returns>
        public static List<TResult> ToList<TResult>(this DataTable dt) where TResult : class, new()
        {
            var prlist = new List<PropertyInfo>();
            Type t = typeof(TResult);
            Array.ForEach<PropertyInfo>(t.GetProperties(), p => { if (dt.Columns.IndexOf(p.Name) != -1) prlist.Add(p); });
            var oblist = new List<TResult>();
            foreach (DataRow row in dt.Rows)
            {
                var ob = new TResult();
                try
                {
                    for (int i = 0; i < prlist.Count; i++)
                    {

                        // DBNull cells are skipped, which leaves the property at its default.
                        if (row[prlist[i].Name] != DBNull.Value)
                        {
                            // Only properties typed decimal?, DateTime?, bool?, int? or string are
                            // filled, each by parsing the cell's text. Properties of any other
                            // type, including non-nullable int or decimal, stay at their defaults.
                            if (prlist[i].PropertyType == typeof(decimal?)) prlist[i].SetValue(ob, decimal.Parse(row[prlist[i].Name].ToString()), null);
                            if (prlist[i].PropertyType == typeof(DateTime?)) prlist[i].SetValue(ob, DateTime.Parse(row[prlist[i].Name].ToString()), null);
                            if (prlist[i].PropertyType == typeof(bool?)) prlist[i].SetValue(ob, bool.Parse(row[prlist[i].Name].ToString()), null);
                            if (prlist[i].PropertyType == typeof(Int32?)) prlist[i].SetValue(ob, Int32.Parse(row[prlist[i].Name].ToString()), null);                            
                            if (prlist[i].PropertyType == typeof(string)) prlist[i].SetValue(ob, row[prlist[i].Name].ToString(), null);
                        }
                    }
                }
                catch (Exception ex)
                {
                    string test = ex.ToString();
                }
                // A parse failure stops filling the current object, but the object is still added,
                // holding whatever was set before the failure.
                oblist.Add(ob);
            }
            return oblist;
        }


        /// <summary>
        /// datatable 轉实体
        /// </summary>
        /// <typeparam name="TResult"></typeparam>
        /// <param name="dt"></param>
        /// <returns></returns>
        public static List<TResult> ToListByIndex<TResult>(this DataTable dt) where TResult : class, new()
        {
            var prlist = new List<PropertyInfo>();
            Type t = typeof(TResult);
            // Column i is written into property i, so the mapping depends on GetProperties
            // returning properties in the same order as the table's columns.
            foreach (var p in t.GetProperties())
            {
                prlist.Add(p);
            }
            var list = new List<TResult>();
            try
            {
                foreach (DataRow row in dt.Rows)
                {
                    var ob = new TResult();
                    for (int i = 0; i < dt.Columns.Count; i++)
                    {
                        // A null decimal? cell becomes 0, a null string cell becomes "", and any
                        // other null cell becomes null. Non-null cells of other properties are
                        // assigned as they are, so the types must match.
                        if(prlist[i].PropertyType==typeof(decimal?))
                        prlist[i].SetValue(ob, row.IsNull(i) ? 0 : decimal.Parse(row[i].ToString()), null);
                        else
                        prlist[i].SetValue(ob, row.IsNull(i) ? (prlist[i].PropertyType == typeof(string) ? "" : null) : row[i], null);
                    }
                    list.Add(ob);
                }
            }
            catch(Exception ex)
            {
                string Test = ex.ToString();
            }
            // The try wraps the whole loop, so any failure ends the conversion, for example more
            // columns than properties or a type mismatch. The rows converted before the failure
            // are still returned.
            return list;
        }
    }
}
