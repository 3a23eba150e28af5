/*
 * Converts between objects and ADO.NET data. A sequence becomes a DataTable with one column per
 * property. A DataTable's first row, or a single DataRow, is copied into a target object's
 * properties by matching names. The file also truncates double and decimal values to a given
 * number of decimal places.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// IEnumerableUtility(擴展方法)
    /// </summary>
    public static class IEnumerableUtility
    {
        /// <summary>
        /// 集合轉DataTable
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="paramSource"></param>
        /// <returns></returns>
        public static DataTable ToDataTable<T>(this IEnumerable<T> paramSource)
        {
            DataTable PublicTable = new DataTable();
            Type PublicType = null;
            DataRow PublicRow = null;
            PropertyInfo[] PublicProperty = null;
            Type tempSourceType = null;

            foreach (T paramObject in paramSource)
            {
                // Columns are built from the runtime type of the first element. An empty sequence
                // therefore returns a table with no columns, and later elements must have the same
                // property names.
                if (PublicProperty == null)
                {
                    tempSourceType = paramObject.GetType();
                    PublicProperty = tempSourceType.GetProperties();

                    foreach (PropertyInfo item in PublicProperty)
                    {
                        PublicType = item.PropertyType;
                        // A Nullable<T> property becomes a column of type T.
                        if (PublicType.IsGenericType && PublicType.GetGenericTypeDefinition() == typeof(Nullable<>))
                            PublicType = PublicType.GetGenericArguments()[0];
                        PublicTable.Columns.Add(item.Name, PublicType);
                    }
                }

                PublicRow = PublicTable.NewRow();
                foreach (PropertyInfo item in PublicProperty)
                    PublicRow[item.Name] = item.GetValue(paramObject, null) ?? DBNull.Value;

                PublicTable.Rows.Add(PublicRow);
            }


            return PublicTable;
        }

        /// <summary>
        /// 指定物件屬性與DataTable相同屬性進行賦值
        /// </summary>
        /// <param name="paramSource"></param>
        /// <param name="paramTarget"></param>
        public static void ConvectObject(this DataTable paramSource, ref object paramTarget)
        {
            // Column names must match property names. Cell values are assigned as they are, so
            // column types must be assignable to the property types.
            foreach (PropertyInfo item in paramTarget.GetType().GetProperties())
            {
                if (paramSource.Columns.Contains(item.Name))
                {
                    // Only the first row is read, so a table with no rows throws here. A DBNull
                    // cell is passed to the property as null.
                    item.SetValue(paramTarget, (paramSource.Rows[0][item.Name] == null || paramSource.Rows[0][item.Name] == DBNull.Value) ? null : paramSource.Rows[0][item.Name], null);
                }
            }

             
        }

        /// <summary>
        /// 指定物件屬性與DataRow相同屬性進行賦值
        /// </summary>
        /// <param name="paramSource"></param>
        /// <param name="paramTarget"></param>
        public static void ConvectObject(this DataRow paramSource, ref object paramTarget)
        {
            foreach (PropertyInfo item in paramTarget.GetType().GetProperties())
            {
                //目前無法支援Entity自定義實體
                if (item.PropertyType.FullName.Contains("System.Data.Entity"))
                    continue;
                // Same name matching as the DataTable overload, applied to the given row.
                if (paramSource.Table.Columns.Contains(item.Name))
                {
                    item.SetValue(paramTarget, (paramSource[item.Name] == null || paramSource[item.Name] == DBNull.Value) ? null : paramSource[item.Name], null);
                }
            }
        }

        /// <summary>
        /// 無條件捨去法(double)
        /// </summary>
        /// <param name="paramValue"></param>
        /// <param name="paramPost"></param>
        /// <returns></returns>
        public static double NoRound(this double paramValue, int paramPost)
        {
            //sample:   value=2.556999     post=3    result=2.556
            //          value=2.556666     post=3    result=2.556
            //          value=2.000        post=1    result=2.0

            double tempPostValue = 0;

            // A post of 0 or less floors the value to a whole number.
            if (paramPost <= 0)
                return System.Math.Floor(paramValue);

            tempPostValue = System.Math.Pow(10, paramPost);
            // Floor always rounds toward negative infinity, so -2.5561 with post 3 becomes -2.557,
            // not -2.556.
            return System.Math.Floor(paramValue * tempPostValue) / tempPostValue;
        }

        /// <summary>
        /// 無條件捨去法(decimal)
        /// </summary>
        /// <param name="paramValue"></param>
        /// <param name="paramPost"></param>
        /// <returns></returns>
        public static decimal NoRound(this decimal paramValue, int paramPost)
        {
            //sample:   value=2.556999     post=3    result=2.556
            //          value=2.556666     post=3    result=2.556
            //          value=2.000        post=1    result=2.0
            if (paramPost <= 0)
                return System.Math.Floor(paramValue);

            // The scale 10^post is built by repeated multiplication so it stays an exact decimal.
            // With post 3 the scale is 1000, and 2.556999 becomes Floor(2556.999) = 2556, which
            // divides back to 2.556.
            decimal tempPostValue = 1;
            for (int i = 0; i < paramPost; i++)
                tempPostValue *= 10;
            return System.Math.Floor(paramValue * tempPostValue) / tempPostValue;
        }
        
    }

}
