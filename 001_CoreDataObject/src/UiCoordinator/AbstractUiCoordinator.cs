/*
 * Base for coordinators that turn form controls into Insert, Update, Delete and Select statements
 * for one table. Subclasses build the SQL text, store it in usedExecutedSql and, for queries, put
 * the result in usedQueryDt. The parameterless operations build and execute at once. Schema and
 * database calls are forwarded to the two held objects, which both shown subclasses set to the
 * same SchemaDataObject. BuildWhereCondition supplies the shared WHERE fragments.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;

namespace Core.DataObject.UiCoordinator
{
    public abstract class AbstractUiCoordinator : IUiCoordinator, IDataObject, ISchemaSupportable
    {
        /// <summary>
        /// Source of the schema table, the table name and the column literal formatting; set by the
        /// subclass constructor.
        /// </summary>
        protected ISchemaSupportable schemaSupportable;
        protected IDataObject dataObject;
        protected String usedExecutedSql = null;
        /// <summary>
        /// Result of the last executed Query. It stays null until a query runs, and the other
        /// operations leave it unchanged.
        /// </summary>
        protected DataTable usedQueryDt = null;

        /// <summary>
        /// Only string columns differ between the two: Query makes them a prefix Like match and
        /// Update makes them an exact match.
        /// </summary>
        public enum BuildAction { Query, Update };

        public abstract void DisplayDataToUI(DataRow newDataRow);
        public abstract void ClearUiData();
        public abstract void Insert(bool isExectueNow);
        public abstract void Update(bool isExectueNow);
        public abstract void Delete(bool isExectueNow);
        public abstract void Query(bool isExectueNow);

        public String ExecutedSql
        {
            get
            {
                return usedExecutedSql;
            }
        }

        public DataTable QueryDataTable
        {
            get
            {
                return usedQueryDt;
            }
        }

        /// <summary>
        /// Passing false to the overload instead only builds the statement into ExecutedSql.
        /// </summary>
        public void Insert()
        {
            Insert(true);
        }

        public void Update()
        {
            Update(true);
        }

        public void Delete()
        {
            Delete(true);
        }

        public void Query()
        {
            Query(true);
        }

        protected string BuildWhereCondition(String columnName, String value, Type dataType, BuildAction buildAction)
        {
            String conditionString = null;
            // Single quotes are doubled, so O'Hara becomes O''Hara inside the literal. Null passes
            // through unchanged.
            String quotedValue = value == null ? value : value.Replace("'", "''");
            // Every branch ends with " and " so that callers can chain conditions and trim the
            // tail. For example, Name with "Li" as a string gives "Name Like 'Li%' and " for Query
            // and "Name = 'Li' and " for Update.
            if (dataType == typeof(String))
            {
                if (buildAction == BuildAction.Query)
                    conditionString = columnName + " Like '" + quotedValue + "%' and ";
                else
                    conditionString = columnName + " = '" + quotedValue + "' and ";
            }
            else if (dataType == typeof(bool))
            {
                // Boolean values are compared as quoted text. For example, "True" gives "Flag =
                // 'True' and ".
                conditionString = columnName + " = '" + quotedValue + "' and ";
            }
            else if (value == null || IsNumericLiteral(value))
            {
                // Numeric text goes in unquoted: Id with "42" gives "Id = 42 and ". Text such as
                // "A1" falls through to the quoted branch below.
                conditionString = columnName + " = " + value + " and ";
            }
            else
            {
                conditionString = columnName + " = '" + quotedValue + "' and ";
            }
            return conditionString;
        }

        private static bool IsNumericLiteral(String value)
        {
            decimal parsed;
            // Float style with invariant culture accepts a sign, a decimal point and an exponent,
            // such as "-1.5e3". It rejects thousands separators, so "1,000" is treated as
            // non-numeric, and values beyond the decimal range also return false.
            return decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out parsed);
        }

        #region ISchemaSupportable 成员

        public DataTable GetSchemaTable()
        {
            return schemaSupportable.GetSchemaTable();
        }
        public DataTable GetSchemaTable(String newTableOrSql)
        {
            return schemaSupportable.GetSchemaTable(newTableOrSql);
        }
        public String GenerateColumnString(String value, Type sqlType)
        {
            return schemaSupportable.GenerateColumnString(value, sqlType);
        }

        public String TableName
        {
            get
            {
                return schemaSupportable.TableName;
            }
        }

        #endregion

        #region IDataObject 成员

        public int ExecuteNonQuery(string sql)
        {
            return dataObject.ExecuteNonQuery(sql);
        }

        public DataTable GetDataTableBySql(string sql)
        {
            return dataObject.GetDataTableBySql(sql);
        }

        public DataTable GetDataTableBySql(string sql, int startRecord, int maxRecord, string srcTable)
        {
			return dataObject.GetDataTableBySql(sql,startRecord,maxRecord,srcTable);
        }

        public void BeginTransaction()
        {
            dataObject.BeginTransaction();
        }

        public void Commit()
        {
            dataObject.Commit();
        }

        public void Rollback()
        {
            dataObject.Rollback();
        }

        public System.Data.IDbConnection Connection
        {
            get
            {
                return dataObject.Connection;
            }
        }

        #endregion


        public int ExecuteNonQuery(string sql, List<System.Data.IDbDataParameter> parameters)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public DataTable GetDataTableBySql(string sql, List<System.Data.IDbDataParameter> parameters)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
