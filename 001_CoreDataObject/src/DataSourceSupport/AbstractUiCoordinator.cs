/*
 * Shared base for UI coordinators that run insert, update, delete and query against a schema data
 * object. Each parameterless operation forwards to its abstract overload with true, so subclasses
 * carry out the work at once. Subclasses fill usedExecutedSql and usedQueryDt, which ExecutedSql
 * and QueryDataTable expose. BuildWhereCondition returns one "column op value AND " fragment per
 * call, so conditions can be concatenated.
 */
using System;
using System.Data;
using System.Globalization;

namespace Core.DataObject.DataSourceSupport
{
	/// <summary>
	/// 提供 IUiCoordinator 共用方法
	/// </summary>
	public abstract class AbstractUiCoordinator : IUiCoordinator
	{
        /// <summary>
        /// Selects how string values compare: Query uses a prefix LIKE, and Update uses exact
        /// equality.
        /// </summary>
        public enum BuildAction
        {
            Query,
            Update
        }
        protected SchemaDataObject schemaDataObject;
        protected string usedExecutedSql;
        protected DataTable usedQueryDt;

        public abstract void ClearUiData();
        public abstract void Insert(bool isExectueNow);
        public abstract void Update(bool isExectueNow);
        public abstract void Delete(bool isExectueNow);
        public abstract void Query(bool isExectueNow);
        #region IUiCoordinator 成員
        public string ExecutedSql
        {
            get { return usedExecutedSql; }
        }

        public DataTable QueryDataTable
        {
            get { return usedQueryDt; }
        }
        public void Insert()
        {
            this.Insert(true);
        }
        public void Update()
        {
            this.Update(true);
        }
        public void Delete()
        {
            this.Delete(true);
        }
        public void Query()
        {
            this.Query(true);
        }

        #endregion
        protected string BuildWhereCondition(string columnName,string value,Type dataType,BuildAction buildAction)
		{
			if(dataType==typeof(String))
			{
                if (buildAction == BuildAction.Query)
                    return columnName + " LIKE '" + EscapeSqlText(value) + "%' AND ";
                else
                    return columnName + " = '" + EscapeSqlText(value) + "' AND ";
			}
			else if(dataType==typeof(bool))
			{
				return columnName + " = '" + EscapeSqlText(value) + "' AND ";
			}
			else if(IsNumericType(dataType))
			{
				// Parses with the current culture and prints with the invariant culture, so "1,5"
				// under a comma-decimal culture becomes "Amount = 1.5 AND ". NumberStyles.Float
				// also accepts "1e3", written as 1000. Text that does not parse makes
				// decimal.Parse throw.
				decimal number = decimal.Parse(value, NumberStyles.Float, CultureInfo.CurrentCulture);
				return columnName + " = " + number.ToString(CultureInfo.InvariantCulture) + " AND ";
			}
			else
			{
				// Types other than strings and numbers, such as dates, are quoted as the text
				// given, with single quotes doubled.
				return columnName + " = '" + EscapeSqlText(value) + "' AND ";
			}
		}
        private static string EscapeSqlText(string value)
        {
            // Doubling single quotes keeps the value inside its SQL string literal; null is
            // returned unchanged.
            return value == null ? value : value.Replace("'", "''");
        }
        private static bool IsNumericType(Type dataType)
        {
            return dataType == typeof(byte) || dataType == typeof(sbyte) ||
                dataType == typeof(short) || dataType == typeof(ushort) ||
                dataType == typeof(int) || dataType == typeof(uint) ||
                dataType == typeof(long) || dataType == typeof(ulong) ||
                dataType == typeof(float) || dataType == typeof(double) ||
                dataType == typeof(decimal);
        }
	}
}
