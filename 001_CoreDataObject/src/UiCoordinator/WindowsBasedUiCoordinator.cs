/*
 * Binds a table's schema to WinForms controls. It reads and writes each control's Text to fill the
 * controls from a DataRow, clear them, or build Insert, Update, Delete and Select SQL. Controls
 * are found in one of two ways: by scanning a container's direct children for names
 * ControlNameMatcher accepts, or, when no container was given, by looking up the column name in a
 * SchemaHashtable. Update and Delete restrict rows through BuildWhereSql on the primary key
 * columns. Statements execute only when isExecuteNow is true, and the built text stays readable
 * through ExecutedSql.
 */
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Windows.Forms;

namespace Core.DataObject.UiCoordinator
{
	public class WindowsBasedUiCoordinator : AbstractUiCoordinator
	{
		/// <summary>
		/// Container whose direct Controls are scanned. When it is null, every method looks
		/// controls up in usedSchemaHashtable instead.
		/// </summary>
		private Control basedControl = null;
		private SchemaHashtable usedSchemaHashtable = null;
		public WindowsBasedUiCoordinator(SchemaDataObject newSchemaDataObject,Control newBasedControl)
		{
			schemaSupportable = newSchemaDataObject;
			dataObject = newSchemaDataObject;
			basedControl = newBasedControl;
		}

		public WindowsBasedUiCoordinator(SchemaDataObject newSchemaDataObject,SchemaHashtable schemaHashtable)
		{
			schemaSupportable = newSchemaDataObject;
			dataObject = newSchemaDataObject;
			usedSchemaHashtable = schemaHashtable;
		}

		public override void DisplayDataToUI(System.Data.DataRow newDataRow)
		{
			foreach(DataColumn dataColumn in (schemaSupportable.GetSchemaTable()).Columns)
			{
				if(basedControl != null)
				{
					foreach (Control control in basedControl.Controls)
					{
						if(ControlNameMatcher.IsMatch(ControlType.Windows,dataColumn.ColumnName,control.Name))
						{
							// Any control type is filled through Text; a DBNull cell shows as an
							// empty string.
							control.Text = newDataRow[dataColumn.ColumnName].ToString();
							break;
						}
					}
				}
				else
				{
					// In hashtable mode the column name is the key, and a null lookup result
					// leaves that column untouched.
					Control control = usedSchemaHashtable[dataColumn.ColumnName];
					if(control != null)
					{
						control.Text = newDataRow[dataColumn.ColumnName].ToString();
					}
				}
			}
		}

		public override void Insert(bool isExecuteNow)
		{
			System.Text.StringBuilder wholeSql = new System.Text.StringBuilder();
			System.Text.StringBuilder columsSql = new System.Text.StringBuilder();
			System.Text.StringBuilder valuesSql = new System.Text.StringBuilder();

			wholeSql.Append("Insert Into " + schemaSupportable.TableName + " ");
			foreach(System.Data.DataColumn dataColumn in (schemaSupportable.GetSchemaTable()).Columns)
			{
				// Auto-increment columns are skipped so that the database supplies their values.
				if(dataColumn.AutoIncrement)
					continue;
				if(basedControl != null)
				{
					foreach(Control control in basedControl.Controls)
					{
						if(ControlNameMatcher.IsMatch(ControlType.Windows,dataColumn.ColumnName,control.Name))
						{
							columsSql.Append(dataColumn.ColumnName + ", ");
							// The control's Text, whatever the control type, is formatted by
							// GenerateColumnString for the column's data type.
							valuesSql.Append(schemaSupportable.GenerateColumnString(control.Text,dataColumn.DataType) + ", ");
							break;
						}
					}
				}
				else
				{
					Control control = usedSchemaHashtable[dataColumn.ColumnName];
					if(control != null)
					{
						columsSql.Append(dataColumn.ColumnName + ", ");
						valuesSql.Append(schemaSupportable.GenerateColumnString(control.Text,dataColumn.DataType) + ", ");
					}
				}
			}
			// Two characters remove the last ", ", so "Name, Age, " becomes "Name, Age".
			string columns = columsSql.ToString();
			columns = columns.Substring(0,columns.Length - 2);
			string values = valuesSql.ToString();
			values = values.Substring(0,values.Length - 2);
			usedExecutedSql =  wholeSql.ToString() + "(" + columns + ") Values ( " + values + ")";
			
			RunNonQuerySql(isExecuteNow);
		}

		public override void ClearUiData()
		{
			foreach(System.Data.DataColumn dataColumn in (schemaSupportable.GetSchemaTable()).Columns)
			{
				if(basedControl != null)
				{
					foreach (Control control in basedControl.Controls)
					{
						if(ControlNameMatcher.IsMatch(ControlType.Windows,dataColumn.ColumnName,control.Name))
						{
							control.Text = "";
							break;
						}
					}
				}
				else
				{
					Control control = usedSchemaHashtable[dataColumn.ColumnName];
					if(control != null)
					{
						control.Text = "";
					}
				}
			}
		}

		public override void Update(bool isExecuteNow)
		{
			System.Text.StringBuilder wholeSql = new System.Text.StringBuilder();
			
			wholeSql.Append("Update " + schemaSupportable.TableName + " Set ");
			foreach(System.Data.DataColumn dataColumn in (schemaSupportable.GetSchemaTable()).Columns)
			{
				if(dataColumn.AutoIncrement)
					continue;

				if(basedControl != null)
				{
					foreach(Control control in basedControl.Controls)
					{
						if(ControlNameMatcher.IsMatch(ControlType.Windows,dataColumn.ColumnName,control.Name))
						{
							// Primary key columns that are not auto-increment also appear in the
							// Set list.
							wholeSql.Append(dataColumn.ColumnName + " = " + schemaSupportable.GenerateColumnString(control.Text,dataColumn.DataType) + ", ");
							break;
						}
					}
				}
				else
				{
					Control control = usedSchemaHashtable[dataColumn.ColumnName];
					if(control != null)
					{
						wholeSql.Append(dataColumn.ColumnName + " = " + schemaSupportable.GenerateColumnString(control.Text,dataColumn.DataType) + ", ");
					}
				}
			}

			string columns = wholeSql.ToString();
			// Cuts the trailing ", " so that " Where " and the key conditions follow the last
			// assignment directly.
			columns = columns.Substring(0,columns.Length - 2);
			
			usedExecutedSql =  columns  + " Where " + BuildWhereSql();
			
			RunNonQuerySql(isExecuteNow);
		}

		public override void Query(bool isExecuteNow)
		{
			System.Text.StringBuilder whereSql = new System.Text.StringBuilder();
			System.Text.StringBuilder columns = new System.Text.StringBuilder();
			foreach(System.Data.DataColumn dataColumn in (schemaSupportable.GetSchemaTable()).Columns)
			{
				if(basedControl != null)
				{
					// There is no break, so every matching control adds a selected column and a
					// condition.
					foreach (Control control in basedControl.Controls)
					{
						if(ControlNameMatcher.IsMatch(ControlType.Windows,dataColumn.ColumnName,control.Name))
						{
							columns.Append(dataColumn.ColumnName + ", ");
							// Empty text still adds a condition here. For a string column it
							// becomes Like '%', which matches any non-null value.
							whereSql.Append(BuildWhereCondition(dataColumn.ColumnName,control.Text,dataColumn.DataType,BuildAction.Query));
						}
					}
				}
				else
				{
					Control control = usedSchemaHashtable[dataColumn.ColumnName];
					if(control != null)
					{
						columns.Append(dataColumn.ColumnName + ", ");
						whereSql.Append(BuildWhereCondition(dataColumn.ColumnName,control.Text,dataColumn.DataType,BuildAction.Query));
					}
				}
			}

			string strWhereSql = whereSql.ToString();
			// Four characters drop the last "and ", so "Name Like 'Li%' and " becomes "Name Like
			// 'Li%' ". The Where keyword is always written.
			strWhereSql = strWhereSql.Substring(0,strWhereSql.Length - 4);
			
			string columnsSql = columns.ToString();
			columnsSql = columnsSql.Substring(0,columnsSql.Length - 2);
			
			usedExecutedSql = "Select " + columnsSql + " From " + schemaSupportable.TableName + " Where " + strWhereSql;
			
			RunQuerySql(isExecuteNow);
		}
		
		public override void Delete(bool isExecuteNow)
		{
			System.Text.StringBuilder fullSql = new System.Text.StringBuilder();
			fullSql.Append("Delete From " + schemaSupportable.TableName + " ");
			// Only the key conditions from BuildWhereSql limit which rows are deleted.
			usedExecutedSql = fullSql.ToString() + " Where " + BuildWhereSql();
			RunNonQuerySql(isExecuteNow);
		}

		/// <summary>
		/// Builds equality conditions for the primary key columns; empty text is not rejected. In
		/// container mode every matching control adds one condition. Keys Id and Code holding "5"
		/// and "A" give "Id = 5 and Code = 'A' ".
		/// </summary>
		private string BuildWhereSql()
		{
			System.Text.StringBuilder whereSql = new System.Text.StringBuilder();
			DataColumn[] dataColumns = (schemaSupportable.GetSchemaTable()).PrimaryKey;
			string generatedWhereCondition;
			for(int dataColumnIndex=0; dataColumnIndex < dataColumns.Length; dataColumnIndex++)
			{
				if(basedControl != null)
				{
					foreach (Control control in basedControl.Controls)
					{
						if(ControlNameMatcher.IsMatch(ControlType.Windows,dataColumns[dataColumnIndex].ColumnName,control.Name))
						{
							whereSql.Append(BuildWhereCondition(dataColumns[dataColumnIndex].ColumnName,control.Text,dataColumns[dataColumnIndex].DataType,BuildAction.Update));
						}
					}
				}
				else
				{
					Control control = usedSchemaHashtable[dataColumns[dataColumnIndex].ColumnName];
					if(control != null)
					{
						whereSql.Append(BuildWhereCondition(dataColumns[dataColumnIndex].ColumnName,control.Text,dataColumns[dataColumnIndex].DataType,BuildAction.Update));
					}
				}
			}
			generatedWhereCondition = whereSql.ToString();
			generatedWhereCondition = generatedWhereCondition.Substring(0,generatedWhereCondition.Length - 4);
			return generatedWhereCondition;
		}
		private void RunNonQuerySql(bool isExecuteNow)
		{
			if(isExecuteNow)
			{
				try
				{
					int result = dataObject.ExecuteNonQuery(usedExecutedSql);
					// Zero affected rows raises UiCordinatorException carrying the SQL, and the
					// handlers below do not catch it.
					if(result <= 0)
					{
						throw new Exceptions.UiCordinatorException("No data affected! sql=" + usedExecutedSql);
					}
				
				}
				catch(SqlException sqlException)
				{
					// Only SqlException and OleDbException are wrapped; errors from other
					// providers propagate as they are.
					throw new Exceptions.UiCordinatorException(sqlException);
				}
				catch(OleDbException oleDbException)
				{
					throw new Exceptions.UiCordinatorException(oleDbException);
				}
			}
		}
		private void RunQuerySql(bool isExecuteNow)
		{
			if(isExecuteNow)
			{
				try
				{
					// The table is replaced only when the query succeeds; with isExecuteNow false,
					// the previous table stays.
					usedQueryDt = dataObject.GetDataTableBySql(usedExecutedSql);
				}
				catch(SqlException sqlException)
				{
					throw new Exceptions.UiCordinatorException(sqlException);
				}
				catch(OleDbException oleDbException)
				{
					throw new Exceptions.UiCordinatorException(oleDbException);
				}
			}
		}
	}
}
