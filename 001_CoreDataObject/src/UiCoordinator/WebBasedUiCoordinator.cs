/*
 * Binds a table's schema to ASP.NET controls. Each schema column is matched to a control ID
 * through ControlNameMatcher, and control values are either turned into Insert, Update, Delete or
 * Select SQL or filled from a DataRow. Only TextBox and DropDownList values are read, and matching
 * scans the collection's direct members in order. Update and Delete restrict rows through
 * BuildWhereSql, which demands a value for each primary key control it finds. Statements run only
 * when isExecuteNow is true. The hashtable constructor leaves the collection null, and then any
 * column loop throws.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Core.DataObject.UiCoordinator
{
	public class WebBasedUiCoordinator : AbstractUiCoordinator
	{
		/// <summary>
		/// Collection searched for matching controls. It can be replaced through ChildControls, and
		/// a null value makes every column loop throw.
		/// </summary>
		private ControlCollection controls = null;
		private SchemaHashtable usedSchemaHashtable = null;

		public WebBasedUiCoordinator(SchemaDataObject newSchemaDataObject,ControlCollection newCollection)
		{
			schemaSupportable = newSchemaDataObject;
			dataObject = newSchemaDataObject;
			controls = newCollection;
		}

		public WebBasedUiCoordinator(SchemaDataObject newSchemaDataObject,SchemaHashtable schemaHashtable)
		{
			schemaSupportable = newSchemaDataObject;
			dataObject = newSchemaDataObject;
			usedSchemaHashtable = schemaHashtable;
		}

		public override void DisplayDataToUI(System.Data.DataRow newDataRow)
		{
			// For each column, the first control whose ID matches receives the row's value. Null
			// controls and controls without an ID are skipped.
			foreach(DataColumn dataColumn in (schemaSupportable.GetSchemaTable()).Columns)
			{
				if(controls != null)
				{
					foreach (Control control in controls)
					{
						if(control == null || control.ID == null)
						{
							continue;
						}
						if(ControlNameMatcher.IsMatch(ControlType.Web,dataColumn.ColumnName,control.ID))
						{
							// The runtime type name of the cell, not the column type, decides the
							// formatting. A DBNull cell therefore passes "System.DBNull" and an
							// empty string.
							SetControlValue(control,newDataRow[dataColumn.ColumnName].ToString(),newDataRow[dataColumn.ColumnName].GetType().ToString());
							break;
						}
					}
				}
				else
				{
					throw new System.ApplicationException("Not Implemented!");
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
				// Auto-increment columns are left out so that the database assigns their values.
				if(dataColumn.AutoIncrement)
					continue;
				if(controls != null)
				{
					foreach(Control control in controls)
					{
						if(control == null || control.ID == null)
						{
							continue;
						}
						// Only the first matching control per column is used; columns with no
						// match are left out of the statement.
						if(ControlNameMatcher.IsMatch(ControlType.Web,dataColumn.ColumnName,control.ID.ToString()))
						{
							columsSql.Append(dataColumn.ColumnName + ", ");
							string controlValue = GetControlValue(control);
							// The literal comes from GenerateColumnString, given the control text
							// and the column's data type.
							valuesSql.Append(schemaSupportable.GenerateColumnString(controlValue,dataColumn.DataType) + ", ");
							break;
						}
					}
				}
				else
				{
					throw new System.ApplicationException("Not Implemented!");
				}
			}
			string columns = columsSql.ToString();
			// Both lists end in ", ", so two characters are cut. For example, "Name, Age, "
			// becomes "Name, Age", giving Insert Into T (Name, Age) Values ( v1, v2).
			if(columns.IndexOf(", ")>0)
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
				if(controls != null)
				{
					foreach (Control control in controls)
					{
						if(control == null || control.ID == null)
						{
							continue;
						}
						if(ControlNameMatcher.IsMatch(ControlType.Web,dataColumn.ColumnName,control.ID))
						{
							// Exact type tests: a TextBox is emptied, a DropDownList returns to
							// its first item, and any other matched control is left as it is but
							// still ends the search.
							if(control.GetType() == typeof(TextBox))
							{
								((System.Web.UI.WebControls.TextBox)control).Text = "";
							}
							else if(control.GetType() == typeof(System.Web.UI.WebControls.DropDownList))
							{
								((System.Web.UI.WebControls.DropDownList)control).SelectedIndex = 0;
							}
							break;
						}
					}
				}
				else
				{
					throw new System.ApplicationException("Not Implemented!");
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

				if(controls != null)
				{
					foreach(Control control in controls)
					{
						if(control == null || control.ID == null)
						{
							continue;
						}
						if(ControlNameMatcher.IsMatch(ControlType.Web,dataColumn.ColumnName,control.ID))
						{
							// Primary key columns that are not auto-increment are also written
							// into the Set list, taken from the same control the Where clause
							// later reads.
							wholeSql.Append(dataColumn.ColumnName + " = " + schemaSupportable.GenerateColumnString(GetControlValue(control),dataColumn.DataType) + ", ");
							break;
						}
					}
				}
				else
				{
					throw new System.ApplicationException("Not Implemented!");
				}
			}

			// For example, "Update T Set Name = v1, Age = v2, " is cut to end at v2 before " Where
			// " and the key conditions are appended. If BuildWhereSql throws, ExecutedSql keeps
			// its previous text.
			string columns = wholeSql.ToString();
			if(columns.IndexOf(", ")>0)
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
				if(controls != null)
				{
					// There is no break here, so every control matching a column adds that column
					// again and, when filled, another condition.
					foreach (Control control in controls)
					{
						if(control == null || control.ID == null)
						{
							continue;
						}
						if(ControlNameMatcher.IsMatch(ControlType.Web,dataColumn.ColumnName,control.ID))
						{
							// Every matched column is selected even when its control is empty;
							// only filled controls filter the rows.
							columns.Append(dataColumn.ColumnName + ", ");
							string dataColumnValue = GetControlValue(control);
							// Empty inputs and boolean columns add no condition, so a blank form
							// selects every row of the table.
							if(dataColumnValue != null && !dataColumnValue.Equals("") && dataColumn.DataType != typeof(bool))
							{
								whereSql.Append(BuildWhereCondition(dataColumn.ColumnName,GetControlValue(control),dataColumn.DataType,BuildAction.Query));
							}
						}
					}
				}
				else
				{
					throw new System.ApplicationException("Not Implemented!");
				}
			}

			string strWhereSql = whereSql.ToString();
			// Conditions end in "and ", so four characters are cut and "Name Like 'Li%' and "
			// becomes "Name Like 'Li%' ". With no conditions, the Where keyword is left out
			// entirely.
			if(strWhereSql.IndexOf("and ")>0)
			{
                strWhereSql = strWhereSql.Substring(0,strWhereSql.Length - 4);
			}

			string columnsSql = columns.ToString();
			if(columnsSql.IndexOf(", ") > 0)
			{
				columnsSql = columnsSql.Substring(0,columnsSql.Length - 2);
			}

			usedExecutedSql = "Select " + columnsSql + " From " + schemaSupportable.TableName + ( strWhereSql.Trim().Length > 0 ? " Where " + strWhereSql : "");
			
			RunQuerySql(isExecuteNow);
		}
		
		public override void Delete(bool isExecuteNow)
		{
			System.Text.StringBuilder fullSql = new System.Text.StringBuilder();
			fullSql.Append("Delete From " + schemaSupportable.TableName + " ");
			// Only the primary key conditions limit the delete. If a key control is empty,
			// BuildWhereSql throws before anything is stored or run.
			usedExecutedSql = fullSql.ToString() + " Where " + BuildWhereSql();
			RunNonQuerySql(isExecuteNow);
		}
		
		public virtual string KeyFieldEnableScript()
		{
			// Builds a client script function KeyFieldEnable whose body sets disabled to an empty
			// string on the Form1 element named after each primary key column. For key Id the body
			// is "Form1.Id.disabled='';".
			System.Text.StringBuilder keyFieldSql = new System.Text.StringBuilder();
			DataColumn[] dataColumns = (schemaSupportable.GetSchemaTable()).PrimaryKey;
			
			for(int dataColumnIndex=0; dataColumnIndex < dataColumns.Length; dataColumnIndex++)
			{
				keyFieldSql.Append("Form1." + dataColumns[dataColumnIndex].ColumnName + ".disabled='';");
			}
			
			return "<script language=JavaScript> function KeyFieldEnable(paramBoolean) {" 
				+ keyFieldSql.ToString() + "}</script>";
		}

		/// <summary>
		/// Joins one equality condition per primary key column, taken from the first control that
		/// matches it. For example, keys Id and Code holding "5" and "A" give "Id = 5 and Code =
		/// 'A' ". A null or empty value in a matched key control throws PrimaryKeyNoValueException.
		/// </summary>
		private string BuildWhereSql()
		{
			System.Text.StringBuilder whereSql = new System.Text.StringBuilder();
			DataColumn[] dataColumns = (schemaSupportable.GetSchemaTable()).PrimaryKey;
			string generatedWhereCondition;
			for(int dataColumnIndex=0; dataColumnIndex < dataColumns.Length; dataColumnIndex++)
			{
				if(controls != null)
				{
					foreach (Control control in controls)
					{
						if(control == null || control.ID == null)
						{
							continue;
						}
						if(ControlNameMatcher.IsMatch(ControlType.Web,dataColumns[dataColumnIndex].ColumnName,control.ID))
						{
							string controlValue = GetControlValue(control);
							if(controlValue == null || controlValue.Equals(""))
								throw new PrimaryKeyNoValueException(dataColumns[dataColumnIndex].ColumnName);
							whereSql.Append(BuildWhereCondition(dataColumns[dataColumnIndex].ColumnName,controlValue, dataColumns[dataColumnIndex].DataType,BuildAction.Update));
							break;
						}
					}
				}
				else
				{
					throw new System.ApplicationException("Not Implemented!");
				}
			}
			generatedWhereCondition = whereSql.ToString();
			if(generatedWhereCondition.IndexOf("and ")>0)
				generatedWhereCondition = generatedWhereCondition.Substring(0,generatedWhereCondition.Length - 4);
			return generatedWhereCondition;
		}

		private void RunNonQuerySql(bool isExecuteNow)
		{
			// When isExecuteNow is false, the SQL is only kept in ExecutedSql.
			if(isExecuteNow)
			{
				try
				{
					int result = dataObject.ExecuteNonQuery(usedExecutedSql);
					// Zero affected rows counts as failure, so an Update or Delete whose key
					// matches no row throws with the SQL in the message.
					if(result <= 0)
					{
						throw new Exceptions.UiCordinatorException("No data affected! sql=" + usedExecutedSql);
					}
				
				}
				catch(SqlException sqlException)
				{
					// Only SqlException and OleDbException are wrapped. Errors from other
					// providers, and the no-rows exception above, propagate unchanged.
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
					// QueryDataTable is replaced only when the query succeeds; a failed query
					// leaves the previous table in place.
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

		/// <summary>
		/// Exact type checks mean subclasses of TextBox or DropDownList, like any other control,
		/// yield an empty string.
		/// </summary>
		private string GetControlValue(Control control)
		{
			string value=""; 
			
			if(control.GetType() == typeof(TextBox))
			{
				value = ((System.Web.UI.WebControls.TextBox)control).Text;
			}
			else if(control.GetType() == typeof(System.Web.UI.WebControls.DropDownList))
			{
				value = ((System.Web.UI.WebControls.DropDownList)control).SelectedValue;
			}
			
			return value;
		}

		private void SetControlValue(Control control,string controlValue,string paramDataType)
		{
			if(control.GetType() == typeof(TextBox))
			{
				// Date cells keep only the text before the first space of their string form.
				if(paramDataType == "System.DateTime")
				{
					int index = controlValue.IndexOf(" ");
					((TextBox)control).Text = controlValue.Substring(0,index);
				}
				else
					((TextBox)control).Text = controlValue;
			}
			else if(control.GetType() == typeof(DropDownList))
			{
				((DropDownList)control).SelectedValue = controlValue;
			}
			else if(control.GetType() == typeof(System.Web.UI.WebControls.HyperLink))
			{
				((System.Web.UI.WebControls.HyperLink)control).NavigateUrl = controlValue;
			}
		}
		/// <summary>
		/// Swapping the collection redirects every later operation; after the hashtable
		/// constructor, this setter is the only shown way to supply controls.
		/// </summary>
		public ControlCollection ChildControls
		{
			get
			{
				return controls;
			}
			set
			{
				controls = value;
			}
		}
	}
}
