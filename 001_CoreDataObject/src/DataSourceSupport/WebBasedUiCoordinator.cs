/*
 * Turns the values in an ASP.NET data-bound control into SQL text for the schema object's table.
 * Each column of its schema table is matched to a child control whose ID equals the column name.
 * The control's value is read as a string and rendered as a SQL literal by BuildWhereCondition or
 * the schema object's GenerateColumnString. Insert, Update, Delete and the Query overloads store
 * the statement in usedExecutedSql and, when isExecuteNow is true, run it through the schema
 * object, keeping query results in usedQueryDt. Update, Delete and the key-based queries take
 * their WHERE clause from the primary-key columns.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data;
using System.Text;
using System.Globalization;
using Core.DataObject.Exceptions;
using Core.DataObject.UiCoordinator;

namespace Core.DataObject.DataSourceSupport
{
    public class WebBasedUiCoordinator:AbstractUiCoordinator
    {
        /// <summary>
        /// Container searched by FindControl for controls named after columns. While it is null,
        /// the loops over the schema columns throw ApplicationException.
        /// </summary>
        private CompositeDataBoundControl formView;
        public WebBasedUiCoordinator(SchemaDataObject newSchemaDataObject, CompositeDataBoundControl newFormView)
        {
            this.schemaDataObject = newSchemaDataObject;
            this.formView = newFormView;
        }
        /// <summary>
        /// Lists every non-auto-increment column that has a control; columns without one are left
        /// out of both the name list and the value list.
        /// </summary>
        public override void Insert(bool isExecuteNow)
        {
            StringBuilder sqlSB = new StringBuilder();
            StringBuilder keySB = new StringBuilder();
            StringBuilder valueSB = new StringBuilder();
            sqlSB.Append("Insert Into " + this.schemaDataObject.TableName+" ");
            foreach (DataColumn column in this.schemaDataObject.GetSchemaTable().Columns)
            {
                if (column.AutoIncrement) continue;
                if(this.formView!=null)
                {
                    Control control = this.formView.FindControl(column.ColumnName);
                    if(control!=null)
                    {
                        keySB.Append(column.ColumnName+", ");
                        string controlValue = this.GetControlValue(control);
                        valueSB.Append(this.schemaDataObject.GenerateColumnString(controlValue,column.DataType)+", ");
                    }
                }
                else
                {
                    throw new ApplicationException("Not Implemented!");
                }
            }
            string key = keySB.ToString();
            if(key.IndexOf(", ")>0) key = key.Substring(0,key.Length-2);
            string value = valueSB.ToString();
            // The trailing ", " is cut without a check. When no column has a control, the value
            // list is empty and Substring(0, -2) throws ArgumentOutOfRangeException before any SQL
            // runs.
            value = value.Substring(0,value.Length-2);
            this.usedExecutedSql=sqlSB.ToString()+"("+key+") Values ( "+value+")";
            this.RunNonQuerySql(isExecuteNow);
        }

        /// <summary>
        /// Resets only controls whose runtime type is exactly TextBox or DropDownList, unlike the
        /// is tests in GetControlValue. Subclasses and other control types keep their values, and
        /// controls without an ID are skipped.
        /// </summary>
        public override void ClearUiData()
        {
            foreach (DataColumn column in this.schemaDataObject.GetSchemaTable().Columns)
            {
                if(this.formView!=null)
                {
                    Control control = this.formView.FindControl(column.ColumnName);
                    if(control==null||control.ID==null)
                    {
                        continue;
                    }
                    if(control.GetType() == typeof(TextBox))
                        ((TextBox)control).Text = "";
                    else if (control.GetType() == typeof(DropDownList))
                        ((DropDownList)control).SelectedIndex = 0;
                }
                else
                {
                    throw new ApplicationException("Not Implemented!");
                }
            }
        }
        /// <summary>
        /// Sets every non-auto-increment column that has a control, primary-key columns included.
        /// BuildWhereSql then limits the statement to the current row, using '=' even for string
        /// keys.
        /// </summary>
        public override void Update(bool isExecuteNow)
        {
            StringBuilder sqlSB = new StringBuilder();
            sqlSB.Append("Update " + this.schemaDataObject.TableName + " Set ");

            foreach (DataColumn column in this.schemaDataObject.GetSchemaTable().Columns)
            {
                if (column.AutoIncrement) continue;
                if(this.formView!=null)
                {
                    Control control = this.formView.FindControl(column.ColumnName);
                    if(control==null||control.ID==null)
                    {
                        continue;
                    }
                    sqlSB.Append(column.ColumnName+" = "
                        +this.schemaDataObject.GenerateColumnString(this.GetControlValue(control), column.DataType)+", ");
                }
                else
                {
                    throw new ApplicationException("Not Implemented!");
                }
            }
            string key = sqlSB.ToString();
            if (key.IndexOf(", ") > 0) key = key.Substring(0, key.Length - 2);

            this.usedExecutedSql = key + " Where " + this.BuildWhereSql();
            this.RunNonQuerySql(isExecuteNow);
        }

        /// <summary>
        /// Selects every column that has a control, auto-increment ones included, and filters on
        /// each non-empty value: strings by LIKE prefix, others by equality. Boolean columns are
        /// never filtered, since a CheckBox always yields "True" or "False" and would otherwise
        /// always restrict the result.
        /// </summary>
        public override void Query(bool isExecuteNow)
        {
            StringBuilder sqlSB = new StringBuilder();        
            StringBuilder keyName = new StringBuilder();
            foreach (DataColumn column in this.schemaDataObject.GetSchemaTable().Columns)
            {
                if(this.formView!=null)
                {
                    Control control = this.formView.FindControl(column.ColumnName);
                    if(control!=null)
                    {
                        keyName.Append(column.ColumnName+", ");
                        string controlValue = this.GetControlValue(control);
                        if (controlValue!=null&&!controlValue.Equals("")&&column.DataType!=typeof(bool))
                        {
                            sqlSB.Append(this.BuildWhereCondition(column.ColumnName, this.GetControlValue(control), column.DataType,BuildAction.Query));
                        }
                    }
                }
                else
                {
                    throw new ApplicationException("Not Implemented!");
                }
            }
            string key = sqlSB.ToString();
            // Every condition ends in " AND ", so cutting four characters leaves a trailing space:
            // "Name LIKE 'Jo%' AND Age = 5 AND " becomes "Name LIKE 'Jo%' AND Age = 5 ". With no
            // conditions, the WHERE clause is left off.
            if (key.IndexOf("and ", StringComparison.OrdinalIgnoreCase) > 0)
            {
                key = key.Substring(0, key.Length - 4);
            }
            string name = keyName.ToString();
            if (name.IndexOf(", ") > 0)
            {
                name = name.Substring(0, name.Length - 2);
            }
            this.usedExecutedSql="Select "+name+" From "+this.schemaDataObject.TableName+((key.Trim().Length>0)?" Where "+key:"");
            this.RunQuerySql(isExecuteNow);
        }
        /// <summary>
        /// Uses the same column list as Query(bool) but filters on the primary key, taking
        /// keyValues in key-column order. keyValues needs at least as many entries as there are key
        /// columns, and a null entry throws NullReferenceException from ToString. Empty values are
        /// skipped, and string keys match as LIKE prefixes because BuildAction.Query is passed.
        /// </summary>
        public void Query(bool isExecuteNow, object[] keyValues)
        {
            StringBuilder sqlSB = new StringBuilder();
            StringBuilder keyName = new StringBuilder();
            foreach (DataColumn column in this.schemaDataObject.GetSchemaTable().Columns)
            {
                if (this.formView != null)
                {
                    Control control = this.formView.FindControl(column.ColumnName);
                    if (control != null)
                    {
                        keyName.Append(column.ColumnName + ", ");
                    }
                }
                else
                {
                    throw new ApplicationException("Not Implemented!");
                }
            }
            DataColumn[] primaryKey = this.schemaDataObject.GetSchemaTable().PrimaryKey;
            if (primaryKey.Length == 0) throw new WebBasedUiCoordinatorExcepiton("No Primary Key!");
            for (int i=0;i<primaryKey.Length;i++)
            {
                string controlValue = keyValues[i].ToString();
                if (controlValue!=null&&!controlValue.Equals(""))
                {
                    sqlSB.Append(this.BuildWhereCondition(primaryKey[i].ColumnName, controlValue, primaryKey[i].DataType, BuildAction.Query));
                }
            }
            string key = sqlSB.ToString();
            if (key.IndexOf("and ", StringComparison.OrdinalIgnoreCase) > 0)
            {
                key = key.Substring(0, key.Length - 4);
            }
            string name = keyName.ToString();
            if (name.IndexOf(", ") > 0)
            {
                name = name.Substring(0, name.Length - 2);
            }
            this.usedExecutedSql = "Select " + name + " From " + this.schemaDataObject.TableName + ((key.Trim().Length > 0) ? " Where " + key : "");
            this.RunQuerySql(isExecuteNow);
        }
        /// <summary>
        /// Appends primary-key conditions to caller-supplied SQL, which must already end inside a
        /// WHERE clause because the conditions follow a bare " and ". An ORDER BY found
        /// case-insensitively after position 0 is split off first and put back at the end. Key
        /// columns are qualified with the table name.
        /// </summary>
        public void Query(bool isExecuteNow, object[] keyValues,string newQuerySql)
        {
            StringBuilder sqlSB = new StringBuilder();
            StringBuilder orderSB = new StringBuilder();
            string upperQuerySql = newQuerySql.ToUpperInvariant();
            int order=upperQuerySql.IndexOf("ORDER BY", StringComparison.Ordinal);
            if (order>0)
            {
                sqlSB.Append(newQuerySql.Substring(0, order));
                orderSB.Append(newQuerySql.Substring(order));
            }
            else
            {
                sqlSB.Append(newQuerySql);
            }
            sqlSB.Append(" and ");
            DataColumn[] primaryKey = this.schemaDataObject.GetSchemaTable().PrimaryKey;
            if (primaryKey.Length == 0) throw new WebBasedUiCoordinatorExcepiton("No Primary Key!");
            for (int i = 0; i < primaryKey.Length; i++)
            {
                string controlValue = keyValues[i].ToString();
                if (controlValue != null && !controlValue.Equals(""))
                {
                    sqlSB.Append(this.BuildWhereCondition(this.schemaDataObject.TableName+"."+primaryKey[i].ColumnName, controlValue, primaryKey[i].DataType, BuildAction.Query));
                }
            }
            // Trace: "SELECT * FROM T WHERE x=1 ORDER BY y" with Id 7 gives "SELECT * FROM T WHERE
            // x=1  and T.Id = 7 ORDER BY y". If every key value is empty, the four-character cut
            // removes the lone "and " instead.
            string key = sqlSB.ToString();
            if (key.IndexOf("and ", StringComparison.OrdinalIgnoreCase) > 0)
            {
                key = key.Substring(0, key.Length - 4);
            }
            this.usedExecutedSql = key+orderSB.ToString();
            this.RunQuerySql(isExecuteNow);
        }

        /// <summary>
        /// Returns the filter that Query(bool) would put after WHERE, with each column prefixed by
        /// the table name, and runs nothing. An empty result means no control had a usable value.
        /// </summary>
        public string GetQueryCondition()
        {
            StringBuilder sqlSB = new StringBuilder();
            foreach (DataColumn column in this.schemaDataObject.GetSchemaTable().Columns)
            {
                if (this.formView != null)
                {
                    Control control = this.formView.FindControl(column.ColumnName);
                    if (control != null)
                    {
                        string controlValue = this.GetControlValue(control);
                        if (controlValue != null && !controlValue.Equals("") && column.DataType != typeof(bool))
                        {
                            sqlSB.Append(this.BuildWhereCondition(this.schemaDataObject.TableName+"."+column.ColumnName, this.GetControlValue(control), column.DataType, BuildAction.Query));
                        }
                    }
                }
                else
                {
                    throw new ApplicationException("Not Implemented!");
                }
            }
            string key = sqlSB.ToString();
            if (key.IndexOf("and ", StringComparison.OrdinalIgnoreCase) > 0)
            {
                key = key.Substring(0, key.Length - 4);
            }            
            return key;
        }
        /// <summary>
        /// Limits the filter to columns named in controlIDs, compared case-insensitively, and the
        /// first matching ID wins. A listed ID with no control in formView throws
        /// WebBasedUiCoordinatorExcepiton. IDs that match no column are ignored.
        /// </summary>
        public string GetQueryCondition(string[] controlIDs)
        {
            StringBuilder sqlSB = new StringBuilder();
            foreach (DataColumn column in this.schemaDataObject.GetSchemaTable().Columns)
            {
                if (this.formView != null)
                {
                    for (int i = 0; i < controlIDs.Length; ++i)
                    {
                        if (!controlIDs[i].ToLower().Equals(column.ColumnName.ToLower())) continue;
                        Control control = this.formView.FindControl(controlIDs[i]);
                        if(control==null) throw new WebBasedUiCoordinatorExcepiton(controlIDs[i] + " doesn't exist in ForViewInput!");
                        string controlValue = this.GetControlValue(control);
                        if (controlValue != null && !controlValue.Equals("") && column.DataType != typeof(bool))
                        {
                            sqlSB.Append(this.BuildWhereCondition(this.schemaDataObject.TableName + "." + column.ColumnName, this.GetControlValue(control), column.DataType, BuildAction.Query));
                        }
                        break;
                    }
                }
                else
                {
                    throw new ApplicationException("Not Implemented!");
                }
            }
            string key = sqlSB.ToString();
            if (key.IndexOf("and ", StringComparison.OrdinalIgnoreCase) > 0)
            {
                key = key.Substring(0, key.Length - 4);
            }
            return key;
        }
        /// <summary>
        /// Deletes the row identified by the primary-key controls; BuildWhereSql decides how
        /// missing or empty keys behave.
        /// </summary>
        public override void Delete(bool isExecuteNow)
        {
            StringBuilder sqlSB = new StringBuilder();
            sqlSB.Append("Delete From " + this.schemaDataObject.TableName + " ");
            

            this.usedExecutedSql = sqlSB.ToString() + " Where " + this.BuildWhereSql();
            this.RunNonQuerySql(isExecuteNow);
        }
        /// <summary>
        /// Returns a script block defining KeyFieldEnable, which clears the disabled attribute of
        /// Form1.&lt;column&gt; for each primary-key column, for example Form1.Id.disabled=''; for
        /// key Id.
        /// </summary>
        public virtual string KeyFieldEnableScript()
        {
            StringBuilder sb=new StringBuilder();
            DataColumn[] primaryKey = this.schemaDataObject.GetSchemaTable().PrimaryKey;
            if (primaryKey.Length == 0) throw new WebBasedUiCoordinatorExcepiton("No Primary Key!");
            for (int i = 0; i < primaryKey.Length; i++)
            {
                sb.Append("Form1."+primaryKey[i].ColumnName+".disabled='';");
            }
            return "<script language=JavaScript> function KeyFieldEnable(paramBoolean) {"+sb.ToString()+"}</script>";
        }
        /// <summary>
        /// Builds '=' conditions for each primary-key column from its control, so string keys never
        /// use LIKE. A key control that exists but is empty throws PrimaryKeyNoValueException. A
        /// key without a control is skipped, and if none has one the result is empty, leaving the
        /// statement ending in " Where ".
        /// </summary>
        private String BuildWhereSql()
        {
            StringBuilder sb = new StringBuilder();
            DataColumn[] primaryKey = this.schemaDataObject.GetSchemaTable().PrimaryKey;
            if (primaryKey.Length == 0) throw new WebBasedUiCoordinatorExcepiton("No Primary Key!");
            for (int i = 0; i < primaryKey.Length; i++)
            {
                Control control = this.formView.FindControl(primaryKey[i].ColumnName);
                if(control==null||control.ID==null)
                {
                    continue;
                }
                String controlValue = GetControlValue(control);
                if(controlValue==null||controlValue.Equals(""))
                    throw new PrimaryKeyNoValueException(primaryKey[i].ColumnName);
                sb.Append(this.BuildWhereCondition(primaryKey[i].ColumnName, controlValue, primaryKey[i].DataType,BuildAction.Update));
            }
            String sql = sb.ToString();
            if (sql.IndexOf("and ", StringComparison.OrdinalIgnoreCase) > 0)
                sql = sql.Substring(0, sql.Length-4);
            return sql;
        }
        /// <summary>
        /// With isExecuteNow false, only usedExecutedSql is set. When the statement runs and
        /// affects zero or fewer rows, a UiCordinatorException carrying the SQL propagates
        /// unchanged, while SqlException and OleDbException are wrapped in UiCordinatorException.
        /// </summary>
        private void RunNonQuerySql(bool isExecuteNow)
        {
            if (isExecuteNow)
            {
                try
                {
                    int retNum = this.schemaDataObject.ExecuteNonQuery(usedExecutedSql);
                    if (retNum <= 0)
                    {
                        throw new UiCordinatorException("No data affected! sql=" + usedExecutedSql);                      
                    }
                }
                catch (SqlException e)
                {
                    throw new UiCordinatorException(e);
                }
                catch (OleDbException e)
                {
                    throw new UiCordinatorException(e);
                }
            }

        }
        /// <summary>
        /// Stores the result table in usedQueryDt only when executing, and wraps database
        /// exceptions in UiCordinatorException.
        /// </summary>
        private void RunQuerySql(bool isExecuteNow)
        {
            if (isExecuteNow)
            {
                try
                {
                    this.usedQueryDt = this.schemaDataObject.GetDataTableBySql(usedExecutedSql);
                }
                catch (SqlException e)
                {
                    throw new UiCordinatorException(e);
                }
                catch (OleDbException e)
                {
                    throw new UiCordinatorException(e);
                }
            }
        }
        /// <summary>
        /// The is checks run in order, so a subclass takes the first matching branch; a
        /// RadioButton, which derives from CheckBox, yields "True" or "False". Any other control
        /// type throws DataTypeNotSupportedByDataObjectException.
        /// </summary>
        private string GetControlValue(Control control)
        {
            string controlValue="";
            if (control is TextBox)
            {
                controlValue = ((TextBox)control).Text;
            }
            else if (control is DropDownList)
            {
                controlValue = ((DropDownList)control).SelectedValue;
            }
            else if (control is Label)
            {
                controlValue = ((Label)control).Text;
            }
            else if (control is CheckBox)
            {
                controlValue = ((CheckBox)control).Checked.ToString();
            }
            else if (control is RadioButtonList)
            {
                controlValue = ((RadioButtonList)control).SelectedValue;
            }
            else if (control is HiddenField)
            {
                controlValue = ((HiddenField)control).Value;
            }
            else if (control is DataObjectSupportedUserControl)
            {
                controlValue=((DataObjectSupportedUserControl)control).Text;
            }
            else
            {
                throw new DataTypeNotSupportedByDataObjectException(control.GetType());
            }
            return controlValue;
        }
        /// <summary>
        /// Doubles each single quote so the value stays inside its SQL string literal: O'Neil
        /// becomes O''Neil.
        /// </summary>
        private static string EscapeSqlValue(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }
        /// <summary>
        /// Turns numeric text into invariant form, or returns null for non-numeric types so the
        /// caller quotes the value instead. Single and Double columns round-trip through double
        /// with "R". Integer and Decimal columns go through decimal, so "1,000" becomes 1000 and
        /// "1.5" stays 1.5 even for an Int32 column. Commas are read as group separators, so "1,5"
        /// becomes 15. Unparsable text throws FormatException.
        /// </summary>
        private static string FormatSqlNumber(string value, Type dataType)
        {
            switch (Type.GetTypeCode(dataType))
            {
                case TypeCode.Single:
                case TypeCode.Double:
                    return double.Parse(value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString("R", CultureInfo.InvariantCulture);
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Int32:
                case TypeCode.UInt32:
                case TypeCode.Int64:
                case TypeCode.UInt64:
                case TypeCode.Decimal:
                    return decimal.Parse(value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
                default:
                    return null;
            }
        }
        /// <summary>
        /// Renders one condition followed by " AND ", which callers cut after the last one. Strings
        /// use LIKE 'v%' for BuildAction.Query and '=' otherwise; booleans are quoted as given;
        /// numbers go unquoted through FormatSqlNumber. Other types, such as Guid, fall back to a
        /// quoted, escaped value.
        /// </summary>
        protected string BuildWhereCondition(string columnName, string value, Type dataType, BuildAction buildAction)
        {
            if (dataType.Equals(typeof(String)))
            {
                if(buildAction==BuildAction.Query)
                    return columnName + " LIKE '" + EscapeSqlValue(value) + "%' AND ";
                return columnName + " = '" + EscapeSqlValue(value) + "' AND ";
            }
            else if(dataType==typeof(Boolean))
            {
                return columnName + " = '" + EscapeSqlValue(value) + "' AND ";
            }
            else if(dataType==typeof(DateTime))
            {
                // Convert.ToDateTime parses with the current culture, but the output pattern is
                // fixed with the invariant culture, so the SQL text doesn't depend on the server's
                // date format.
                return columnName + " = '" + Convert.ToDateTime(value).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture) + "' AND ";
            }
            string number = FormatSqlNumber(value, dataType);
            if (number != null)
                return columnName + " = " + number + " AND ";
            return columnName + " = '" + EscapeSqlValue(value) + "' AND ";
        }
    }
}
