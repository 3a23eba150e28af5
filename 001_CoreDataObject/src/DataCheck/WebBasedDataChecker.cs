/*
 * Generates client-side JavaScript validation for an ASP.NET page from a schema table, rather than
 * checking values on the server. CheckData and CheckDataAndShowError go through CheckError, which
 * finds the form control and pairs each visible schema column with a matching control.
 * CheckDataGridItemData does the same for controls in a grid item template and skips drop-down
 * lists. For each pair, GetFieldCheckScript appends checks to one checkData function, followed by
 * the shared ValidateDate function. The script is registered once per page under the key
 * "Startup". Column visibility comes from an XML configuration file, loaded on first use and then
 * cached in configDataRow.
 */
using System;
using System.Web;
using System.Text;
using System.Data;
using System.Configuration;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Core.DataObject.DataCheck
{
	/// <summary>
	/// 驗證資料基於網頁( 確認輸入資料的合法性 by JavaScript)
	/// </summary>
	public class WebBasedDataChecker : DataChecker
	{
		/// <summary>
		/// Page that receives the startup script; its top-level Controls are searched for the form.
		/// </summary>
		private System.Web.UI.Page basedControl;
		/// <summary>
		/// Set by CheckError to the first top-level control whose ID equals formName; its children
		/// are the controls that get checked.
		/// </summary>
		private Control formControl;
		/// <summary>
		/// Configuration rows for configTableName, each carrying ColumnName and Visible;
		/// CheckColumnVisible loads them on first use.
		/// </summary>
		private DataRow[] configDataRow;
		/// <summary>
		/// 控制項所在的欄位名稱
		/// </summary>
		private string itemCellHeader;
		/// <summary>
		/// Used twice: to locate the form control, and as the prefix of every generated element
		/// reference, e.g. "form1.Name.value".
		/// </summary>
		private string formName="";
		private string configTableName = "";
		/// <summary>
		/// Must be set through DataGridControlCollection before CheckDataGridItemData runs, because
		/// that method enumerates it for every visible column.
		/// </summary>
		private ControlCollection controlCollection = null;
		public WebBasedDataChecker(System.Web.UI.Page newBasedControl,string newFormName,
                ISchemaSupportable newSchemaDataObject,string newConfigurationTableName)
		{
			basedControl = newBasedControl;
			formName = newFormName;
			schemaDataObject = newSchemaDataObject;
			configTableName = newConfigurationTableName;
		}
		public System.Web.UI.Page CheckedBasedControl
		{
			set { basedControl = value; }
			get { return basedControl; }
		}
		/// <summary>
		/// 取得DataGrid上ItemTemplate上的所有控制項清單
		/// </summary>
		public System.Web.UI.ControlCollection DataGridControlCollection
		{
			set { controlCollection = value; }
			get { return  controlCollection; }
		}
		public string DataGridItemCellHeader
		{
			set { itemCellHeader = value; }
			get { return itemCellHeader; }
		}
        public string ConfigurationTableName
        {
            set { configTableName = value;  }
            get { return configTableName;  }
        }
		public override bool CheckData()
		{
			// Only emits and registers the script; the returned flag says whether any check was
			// generated, not whether the input is valid.
			return CheckError();
		}
		/// <summary>
		///  確認資料並顯示錯誤
		/// </summary>
		/// <returns> 輸入正確回傳 true，輸入不正確回傳 false </returns>
		public override bool CheckDataAndShowError()
		{
			return CheckError();
		}
		/// <summary>
		/// 確認 DataGrid 內輸入資料的合法性
		/// </summary>
		/// <returns>是否產生了檢查用的指令碼</returns>
		public virtual bool CheckDataGridItemData()
		{
			// Becomes true as soon as GetFieldCheckScript emits any check for any column.
			bool isError = false;
			StringBuilder scriptString = new StringBuilder();
			scriptString.Append("<script language=JavaScript> function checkData() {");
			string controlId;
			string columnName;
			DataTable schemaTable = schemaDataObject.GetSchemaTable();
			for(int i = 0;i<schemaTable.Columns.Count ;i++)
			{	
				if(!CheckColumnVisible(schemaTable.Columns[i].ColumnName)){
					continue;
				}
				columnName = schemaTable.Columns[i].ColumnName;
				// Builds a grid item reference: header "Cell" and column "Name" give
				// item("Cell_Name"), so the script reads form1.item("Cell_Name").value.
				controlId = "item(\""+ itemCellHeader +"_"+ schemaTable.Columns[i].ColumnName +"\")";
				bool matchFind = true;
				// Matches by comparing the control ID directly with the column name, not through
				// ControlNameMatcher; a DropDownList with that ID suppresses every check for the
				// column.
				foreach(Control control in controlCollection)
				{
					if(control.ID.Equals(columnName))
					{
						if(control.GetType()==typeof(DropDownList))
						{
							matchFind = false;//檢查欄位是否為 DropDownList，是的話不用Check
						}
					}
				}
				if(matchFind)	
				isError = GetFieldCheckScript(isError,scriptString,controlId,columnName,schemaTable,i);
			}
			// ValidateDate is defined after checkData in the same script block, so date checks
			// inside checkData can call it.
			scriptString.Append("return true;}" + JavaScriptCheckDateFunction()+"</script>");
			// If a "Startup" script is already registered on the page, the script built here is
			// discarded and the first one stays.
			if (!basedControl.IsStartupScriptRegistered("Startup"))
			{ 
				basedControl.RegisterStartupScript("Startup",scriptString.ToString());
			}
			return isError;
		}
		protected virtual string JavaScriptCheckNumber(string columnName,string controlId)
		{
			StringBuilder script = new StringBuilder();
			// Uses JavaScript isNaN on the raw text; an empty value converts to 0, so it passes
			// this check.
			script.Append("if(isNaN(" + formName + "." + controlId + ".value)){");
			script.Append("alert('" + columnName + "必需是數字');");
			script.Append(formName + "." + controlId + ".focus();");
			script.Append("return false;}");
			return script.ToString();
		}
		protected virtual string JavaScriptCheckDateFunction()
		{
			StringBuilder script = new StringBuilder();
			// The emitted ValidateDate takes the element itself, alerts and focuses it on failure,
			// and returns false.
			script.Append("function ValidateDate(control){");
			script.Append("var bolDateValid;  ");
			script.Append("bolDateValid=true;");
			script.Append("var aryTmp=new Array(2); ");
			// Expects year/month/day split by '/', so aryTmp[0] is the year, [1] the month and [2]
			// the day; "2024/2/29" gives three parts.
			script.Append("aryTmp=control.value.split('/');      ");
			script.Append("if(aryTmp.length!=3){");
			script.Append("alert('日期格式不正確');");
			script.Append("control.focus();");
			script.Append("return false;");
			script.Append("}");			
			script.Append("if(isNaN(aryTmp[0]) || isNaN(aryTmp[1]) || isNaN(aryTmp[2])){");
			script.Append("alert('年月日,都必需是數字!');");
			script.Append("control.focus();");
			script.Append(" return false;");
			script.Append("}");			
			script.Append("if(aryTmp[0]<1 || aryTmp[0]>2100){");
			script.Append("alert('日期,年格式不正確,請重新輸入');");
			script.Append("bolDateValid=false;");
			script.Append("control.focus();");
			script.Append("return false;");
			script.Append("}");	
			script.Append("if(aryTmp[1]<1 || aryTmp[1]>12){");
			script.Append("alert('日期,月不正確(1-12),請重新輸入');");
			script.Append("bolDateValid=false;");
			script.Append("control.focus();");
			script.Append("return false;");
			script.Append("}");	
			// Leap rule applied: a year divisible by 4 and not by 100 allows February 29, e.g.
			// 2024; 2023 takes the later branch, where February allows 28.
			script.Append("if(aryTmp[0]%100!=0 && aryTmp[0]%4==0){");
			script.Append("if(aryTmp[1]==1 || aryTmp[1]==3 || aryTmp[1]==5 || aryTmp[1]==7 || aryTmp[1]==8 || aryTmp[1]==10 || aryTmp[1]==12){");
			script.Append("if(aryTmp[2]<1 || aryTmp[2]>31){");
			script.Append("alert('日期,日不正確(最大 31),請重新輸入');");
			script.Append("bolDateValid=false;");
			script.Append("control.focus();");
			script.Append("return false;");
			script.Append(" }         ");
			script.Append("}");
			script.Append("else if(aryTmp[1]==4 || aryTmp[1]==6 || aryTmp[1]==9 || aryTmp[1]==11){");
			script.Append("  if(aryTmp[2]<1 || aryTmp[2]>30){              ");
			script.Append("      alert('日期,日不正確(小月最大 30),請重新輸入');");
			script.Append("      bolDateValid=false;");
			script.Append("       control.focus();");
			script.Append("     return false;");
			script.Append("   }        ");
			script.Append("  } ");
			script.Append("else{");
			script.Append("    if(aryTmp[2]<1 || aryTmp[2]>29){  ");
			script.Append("      alert('日期,日不正確(2月不得大於 29),請重新輸入');");
			script.Append("      bolDateValid=false;");
			script.Append("       control.focus();");
			script.Append("      return false;");
			script.Append("    }         ");
			script.Append("}     ");
			script.Append("}");
			script.Append("else{");	
			script.Append(" if(aryTmp[1]==1 || aryTmp[1]==3 || aryTmp[1]==5 || aryTmp[1]==7 || aryTmp[1]==8 || aryTmp[1]==10 || aryTmp[1]==12){");
			script.Append(" if(aryTmp[2]<1 || aryTmp[2]>31){          ");
			script.Append("   alert('日期,日不正確(日期不得大於 31),請重新輸入');");
			script.Append("    bolDateValid=false;");
			script.Append("    control.focus();");
			script.Append("    return false;");
			script.Append(" }         ");
			script.Append("} ");
			script.Append("else if(aryTmp[1]==4 || aryTmp[1]==6 || aryTmp[1]==9 || aryTmp[1]==11){");
			script.Append("   if(aryTmp[2]<1 || aryTmp[2]>30){              ");
			script.Append("      alert('日期,日不正確(小月不得大於 30),請重新輸入');");
			script.Append("      bolDateValid=false;");
			script.Append("      control.focus();");
			script.Append("      return false;");
			script.Append("   }        ");
			script.Append(" }");
			script.Append("else{");
			script.Append("   if(aryTmp[2]<1 || aryTmp[2]>28){             ");
			script.Append("     alert('日期,日不正確(不是潤年2月大得大於 28),請重新輸入');");
			script.Append("      bolDateValid=false;");
			script.Append("       control.focus();");
			script.Append("      return false;");
			script.Append("     }         ");
			script.Append("}           ");
			script.Append(" }   ");  
			script.Append("return bolDateValid;");
			script.Append("} ");
			return script.ToString();
		}
		private bool CheckError()
		{
		
			StringBuilder scriptString = new StringBuilder();
			scriptString.Append("<script language=JavaScript> function checkData() {");
			string controlId;
			string columnName;
			// Only the page's direct children are searched; if no top-level control has the form's
			// ID, formControl keeps its earlier value.
			foreach(System.Web.UI.Control control in basedControl.Controls)
			{
				if(control!=null && control.ID!=null && control.ID.Equals(formName))
				{
					formControl = control;
					break;
				}
			}
			DataTable schemaTable = schemaDataObject.GetSchemaTable();
			bool isError = false;
			for(int i = 0;i<schemaTable.Columns.Count; i ++)
			{	
				if(!CheckColumnVisible(schemaTable.Columns[i].ColumnName)){
					continue;
				}
				// Every control in the form is tested against the column, so several controls
				// matching one column each get their own checks.
				foreach(System.Web.UI.Control control in formControl.Controls)
				{
					columnName = schemaTable.Columns[i].ColumnName;
					controlId = control.ID;
					//確認是否為相符的欄位
					if(controlId==null)
					{
						continue;
					}
					if(!ControlNameMatcher.IsMatch(ControlType.Web,columnName,controlId))
					{
						continue;
					}
					isError = GetFieldCheckScript(isError,scriptString,controlId,columnName,
						schemaTable,i);
				}
			}
			scriptString.Append("return true;}" + JavaScriptCheckDateFunction()+"</script>");
			if (!basedControl.IsStartupScriptRegistered("Startup"))
			{ 
				basedControl.RegisterStartupScript("Startup",scriptString.ToString());
			}
			return isError;
		}
		/// <summary>
		/// 檢查此欄位在 Web Form 上是否為可視的
		/// </summary>
		private bool CheckColumnVisible(string columnName)
		{
			// Loads the configuration once per instance; later calls reuse the cached rows.
			if(configDataRow==null)
			{
				SetFieldConfigDataRows();
			}
			for(int i = 0;i < configDataRow.Length;i ++)
			{
				// A column missing from the configuration falls through to the final return, so it
				// counts as hidden and gets no check.
				if(columnName==configDataRow[i]["ColumnName"].ToString())
				{
					// Only the exact text "T" counts as visible.
					if(configDataRow[i]["Visible"].ToString().Equals("T"))
						return true;
					else
						return false;
				}
			}
			return false;
		}
		/// <summary>
		/// 設定此 Web Form 的 欄位組態
		/// </summary>
		private void SetFieldConfigDataRows()
		{
			// The path comes from the FieldConfigurationPath app setting. Tables[0] lists tables
			// by TableName with their id in column 0, and Tables[1] holds the column rows linked
			// by Table_ID.
			string filePath = ConfigurationManager.AppSettings["FieldConfigurationPath"];
			DataSet configDataSet = new DataSet();
			configDataSet.ReadXml(filePath);
			for(int i = 0; i < configDataSet.Tables[0].Rows.Count ; i ++)
			{
				if(configDataSet.Tables[0].Rows[i]["TableName"].Equals(this.configTableName))
				{
					// If several rows share the table name, the last match replaces the earlier
					// selections.
					configDataRow = configDataSet.Tables[1].Select("Table_ID=" + configDataSet.Tables[0].Rows[i][0].ToString());
				}
			}
		}
		/// <summary>
		/// 設定 Web Form 驗證是否可輸入
		/// </summary>
		private bool GetFieldCheckScript(bool isError,StringBuilder script,string controlId,string columnName,
			DataTable schemaTable,int i) 
		{
			// Only columns that reject DBNull get an emptiness check; the appended condition is
			// always the literal "false==false".
			if(!schemaTable.Columns[i].AllowDBNull)
			{
				script.Append("if(" + formName + "." + controlId + ".value=='' && "+
					schemaTable.Columns[i].AllowDBNull.ToString().ToLower() +"==false){");
				script.Append("alert('" + columnName + " 欄位不可以空白');");
				script.Append(formName + "." + controlId + ".focus();");
				script.Append("return false;}");
				isError = true;
			}
			
			// The checks are exclusive: a string column gets a length check, and number and date
			// columns get their own checks.
			Type dataType = schemaTable.Columns[i].DataType;
			// MaxLength is -1 when the schema gives no limit, so no length check is emitted then.
			if(dataType==typeof(String) && schemaTable.Columns[i].MaxLength>=0)
			{
				script.Append("if(" + formName + "." + controlId + ".value.length>"
					+schemaTable.Columns[i].MaxLength.ToString() + "){");
				script.Append("alert('" + columnName + " 欄位過長(最大"+schemaTable.Columns[i].MaxLength.ToString()+")');");
				script.Append(formName + "." + controlId + ".focus();");
				script.Append("return false;}");
				isError = true;
			}
			else if(dataType==typeof(short) || dataType==typeof(int) ||
				dataType==typeof(byte) || dataType==typeof(float) || dataType==typeof(decimal))
			{
				// Only short, int, byte, float and decimal columns get the number check; other
				// numeric types get none.
				script.Append(JavaScriptCheckNumber(schemaTable.Columns[i].ColumnName,controlId));
				isError = true;
			}
			else if(dataType==typeof(DateTime))
			{
				// Calls the ValidateDate function that is appended after checkData in the same
				// script.
				script.Append("if(!ValidateDate(" + formName + "." + controlId + ")){");
				script.Append(formName + "." + controlId + ".focus();");
				script.Append("return false;}");
				isError = true;
			}
			return isError;
		}
	}
}
