/*
 * Reads the column schema of a table or a SQL statement through the inherited connection, command
 * and adapter, and turns string values into SQL literals by .NET type. A constructor or
 * GetSchemaTable(string) first classifies the input; GetSchemaTable then runs a zero-row query, or
 * the statement, through FillSchema, wraps provider errors in TableNotFoundException and closes
 * the connection. GenerateColumnString uses none of that state.
 */
using System;
using System.Data;
using System.Globalization;

using Core.DataObject;
using Core.DataObject.Exceptions;

namespace Core.DataObject
{
    public class SchemaDataObject : SimpleDataObject, ISchemaSupportable
    {
        enum SchemaSource
        {
            Table,
            SQL
        }


        private String usedtableName;
        private String sql;
        private SchemaSource usedSchemaSource;

        public SchemaDataObject(String newTableOrSql)
        {
            SetSchemaDataObject(newTableOrSql);
        }

        public SchemaDataObject(String newTableOrSql, String newXmlPath)
            : base(newXmlPath)
        {
            SetSchemaDataObject(newTableOrSql);
        }

        public SchemaDataObject(String newTableOrSql, String databaseKind, String connectionString)
            : base(databaseKind, connectionString)
        {
            SetSchemaDataObject(newTableOrSql);
        }

        private void SetSchemaDataObject(String newTableOrSql)
        {
            // Any space after trimming marks SQL: "Orders" is a table, "select * from Orders" a
            // statement; only the matching field is written, so the other keeps its earlier value,
            // and a null argument throws NullReferenceException.
            if (newTableOrSql.Trim().IndexOf(" ") >= 0)
            {
                usedSchemaSource = SchemaSource.SQL;
                sql = newTableOrSql;
            }
            else
            {
                usedSchemaSource = SchemaSource.Table;
                usedtableName = newTableOrSql;
            }
        }

        public DataTable GetSchemaTable(String newTableOrSql)
        {
            SetSchemaDataObject(newTableOrSql);
            return GetSchemaTable();
        }

        public DataTable GetSchemaTable()
        {
            if (connection.State == ConnectionState.Closed)
            {
                connection.Open();
            }


            command.Connection = connection;
            command.CommandType = CommandType.Text;
            if (usedSchemaSource == SchemaSource.Table)
            {
                // The where 1 <> 1 clause is always false, so only the column layout comes back,
                // never rows.
                command.CommandText = "select * from " + usedtableName + " where 1 <> 1 ";
            }
            else
            {
                command.CommandText = sql;
            }


            dataAdapter.SelectCommand = command;

            DataSet dataSet = new DataSet();
            DataTable[] schemaTable;
            try
            {
                // SchemaType.Source returns columns as the data source names them, ignoring the
                // adapter's table mappings.
                schemaTable = dataAdapter.FillSchema(dataSet, SchemaType.Source);
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                // SqlClient, OleDb and Odbc failures are wrapped with usedtableName even in SQL
                // mode, where it can be null or an earlier table; any other exception passes
                // through unchanged.
                throw new TableNotFoundException(usedtableName, ex);
            }
            catch (System.Data.OleDb.OleDbException ex1)
            {
                throw new TableNotFoundException(usedtableName, ex1);
            }
            catch (System.Data.Odbc.OdbcException ex2)
            {
                throw new TableNotFoundException(usedtableName, ex2);
            }
            finally
            {
                // Closed even if the connection was already open before the call.
                if (connection.State == ConnectionState.Open)
                {
                    connection.Close();
                }
            }

            if (schemaTable.Length != 0)
            {
                return schemaTable[0];
            }

            return null;
        }

        public string GenerateColumnString(string value, System.Type sqlType)
        {
            string resultValue = null;

            // Null, the exact string "Null" or a blank value gives the unquoted keyword Null; the
            // check is case-sensitive, so "null" for a string column becomes 'null'.
            if (value == null || value.Equals("Null") || value.Trim().Equals(""))
            {
                return "Null";
            }

            if (sqlType.FullName.Equals("System.Char")
                || sqlType.FullName.Equals("System.DateTime")
                || sqlType.FullName.Equals("System.String")
                || sqlType.FullName.Equals("System.Boolean"))
            {

                // Quotes are doubled and the value wrapped: O'Neil becomes 'O''Neil'; Boolean is
                // listed here, so "True" becomes 'True' and never reaches the numeric branch.
                resultValue = "'" +
                    value.Replace("'", "''") + "'";

            }
            else if (sqlType.FullName.Equals("System.Boolean")
                || sqlType.FullName.Equals("System.Byte")
                || sqlType.FullName.Equals("System.Decimal")
                || sqlType.FullName.Equals("System.Double")
                || sqlType.FullName.Equals("System.Int16")
                || sqlType.FullName.Equals("System.Int32")
                || sqlType.FullName.Equals("System.Int64")
                || sqlType.FullName.Equals("System.SByte")
                || sqlType.FullName.Equals("System.Single")
                || sqlType.FullName.Equals("System.TimeSpan")
                || sqlType.FullName.Equals("System.UInt16")
                || sqlType.FullName.Equals("System.UInt32")
                || sqlType.FullName.Equals("System.UInt64"))
            {
                // Numeric and TimeSpan values are validated, not reformatted: "12.5" is returned
                // as 12.5 unquoted, "1e3" as 1e3, and "abc" throws ArgumentException.
                if (!IsNumericValue(value, sqlType))
                {
                    throw new ArgumentException("Value is not a valid " + sqlType.Name + ".", "value");
                }

                resultValue = value;

            }

            // Any other type, such as System.Guid, falls through both branches and returns null.
            return resultValue;
        }

        private static bool IsNumericValue(string value, System.Type sqlType)
        {
            if (sqlType.FullName.Equals("System.TimeSpan"))
            {
                TimeSpan span;
                return TimeSpan.TryParse(value, CultureInfo.InvariantCulture, out span);
            }

            decimal decimalValue;
            // NumberStyles.Float allows surrounding spaces, a leading sign, a decimal point and an
            // exponent but no thousands separator, so "1,000" fails.
            if (decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out decimalValue))
            {
                return true;
            }

            // Double is tried for values beyond decimal's range, e.g. "1e300"; "NaN" and
            // "Infinity" parse as double and are rejected here.
            double doubleValue;
            return double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out doubleValue)
                && !double.IsNaN(doubleValue) && !double.IsInfinity(doubleValue);
        }

        public String TableName
        {
            get
            {
                return usedtableName;
            }
        }
    }
}
