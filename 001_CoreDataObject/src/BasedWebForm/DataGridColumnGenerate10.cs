/*
 * Builds DataGrid template columns from an XML field configuration and, alongside them,
 * accumulates HTML cell strings for a grouped header row and a plain header row.
 * GenerateDataGridColumnsFromXML reads the XML file named by the FieldConfigurationPath app
 * setting. It picks the second-table rows whose Table_ID matches the first-table row whose
 * TableName equals ConfigurationTableName. Each visible row becomes a TemplateColumn made of
 * DataGridTemplate10 instances. No shown code clears the three StringBuilder fields, so repeated
 * calls on one instance keep appending to the column-name list, HeaderGroupText and HeaderText.
 */
using System;
using System.Text;
using System.Data;
using System.Web.UI.WebControls;
using System.Web.UI;
using System.Configuration;

namespace Core.DataObject.BasedWebForm
{
    /// <summary>
	/// DataGridColumnGenerate 類別提供使用者依照與資料庫Table對應的Column名稱產生相對應的資料元件。
	/// </summary>
	public class DataGridColumnGenerate10
	{
		/// <summary>
		/// 牽扯出關聯性的Table 請參照Note.xml裏的說明
		/// </summary>
		private System.Text.StringBuilder columnsName =new System.Text.StringBuilder();
		/// <summary>
		/// 表格欄位名稱建構物件。
		/// </summary>
		private DataRow [] dataRows;
		/// <summary>
		/// UI配置的表格名稱。
		/// </summary>
		private string configTableName;
		/// <summary>
		/// 預設的表格名稱。
		/// </summary>
		private System.Data.DataTable configXmlTable = new System.Data.DataTable();
		/// <summary>
		/// 欄位名稱的建構物件。
		/// </summary>
		private System.Text.StringBuilder hdGroupText =new System.Text.StringBuilder();
		/// <summary>
		/// 表格標題的建構物件。
		/// </summary>
		private System.Text.StringBuilder headerTextBuilder =new System.Text.StringBuilder();

		/// <summary>
		/// 建構DataGridColumnGenerate的預設空值函數。
		/// </summary>
		public DataGridColumnGenerate10()
		{
		}
		/// <summary>
		/// 配置的Data Key Value。
		/// </summary>
		public DataRow[] ConfigurationDataRows
		{
			// Holds the rows found by the most recent lookup that matched a table name; it stays
			// null until a call finds a match.
			get{return dataRows;}
		}
		/// <summary>
		/// 由XML轉換出來的欄位標題群組字串。
		/// </summary>
		public string HeaderGroupText
		{
			// Made of <td> cells from the grouping pass in GenerateDataGridColumnsFromXML: one
			// spanning cell per header group and one plain cell per ungrouped column.
			get{return hdGroupText.ToString();}
		}
        /// <summary>
        /// 配置表格名稱。
        /// </summary>
        public string ConfigurationTableName
        {
            get { return configTableName; }
            set { configTableName = value; }
        }
		/// <summary>
		/// 配置的HeaderText
		/// </summary>
		public string HeaderText
		{
			// One <td> per visible column, holding a span whose pixel width comes from the
			// configured Width and whose text is the raw column name.
			get{return headerTextBuilder.ToString();}
		}


		/// <summary>
		/// 依據XML文件配置，產生相對應的表格。
		/// </summary>
		/// <param name="dataGrid">表格名稱。</param>
		/// <param name="command">表格指令。</param>
		/// <param name="dataTable">資料表格。</param>
		public void GenerateDataGridColumnsFromXML(DataGrid dataGrid, string command, System.Data.DataTable dataTable)
		{
			DataSet configDataSet = new DataSet();
			DataTable configTables = new DataTable();
            // Grouping state across rows. lastHeaderGroupName is the group being spanned,
            // columnNumber is its colspan so far, and lastColumnName is the column that closed a
            // group. isEmptyHeaderGroup is true while that closing column still lacks a cell of
            // its own. totalButtonWith only accumulates widths.
            string headerGroupName = "";
			string lastHeaderGroupName = "";
			string lastColumnName = "";
			int columnNumber =0;
			int totalButtonWith =0;
			bool isEmptyHeaderGroup=false;

                 //檢查是否有自定義表格欄位名稱組態 XML檔。
                if (configTableName != null && !configTableName.Equals(""))
                {
                    //取得表格欄位組態 XML檔的連結。
                    string configFilePath = ConfigurationManager.AppSettings["FieldConfigurationPath"];

                    //將表格欄位名稱組態 XML檔讀至 DataSet 物件。
                    configDataSet.ReadXml(configFilePath);


                    //假如有要連結到表格欄位名稱組態 XML檔的表格欄位名稱資料，則將其複製連結表格欄位名稱DataTable。
                    for (int j = 0; j < configDataSet.Tables[0].Rows.Count; j++)
                    {
                        // The first XML table lists the configured tables. The value in its first
                        // column is the key matched against Table_ID in the second table.
                        string xmlTableName = (string)configDataSet.Tables[0].Rows[j]["TableName"];
                        if (xmlTableName.Equals(configTableName))
                        {
                            // The filter uses the key's string form; for example, key 3 gives
                            // "Table_ID=3". The break keeps only the first table whose name
                            // matches.
                            dataRows = configDataSet.Tables[1].Select("Table_ID=" + configDataSet.Tables[0].Rows[j][0].ToString());
                            break;
                        }
                    }
                }
			// Rows are handled in XML order. Rows marked invisible still join the comma list and
			// are still checked against the data table, but they produce no column and no header
			// cell.
			for (int rowID=0; rowID < dataRows.Length; rowID++)
			{
				// Names are comma-joined with no trailing comma; for example, rows A, B, C give
				// "A,B,C".
				if(rowID == dataRows.Length - 1) columnsName.Append(dataRows[rowID]["ColumnName"]);
				else columnsName.Append(dataRows[rowID]["ColumnName"]+",");

				TemplateColumn templeteColumn = new TemplateColumn();   
				string columnName =dataRows[rowID]["ColumnName"].ToString();
				string chineseName=dataRows[rowID]["ChineseName"].ToString();
                headerGroupName = dataRows[rowID]["HeaderGroupName"].ToString();
				string textField=dataRows[rowID]["TextField"].ToString();
				string valueField=dataRows[rowID]["ValueField"].ToString();
				string displayControl=dataRows[rowID]["DisplayControl"].ToString();
				string editControl =dataRows[rowID]["EditControl"].ToString();
				// Width goes through Convert.ToInt16, so it must be numeric and fit a 16-bit
				// integer, or Convert throws.
				int columnWitdh=Convert.ToInt16 (dataRows[rowID]["Width"]);
				// Every configured column, visible or not, must exist in the data table being
				// bound.
				if(dataTable.Columns[columnName]==null)
				{
                    throw new ColumnNotMatchException(columnName);
				}
				Type columnType = dataTable.Columns[columnName].DataType;
				string referenceName=dataRows[rowID]["ReferenceTable"].ToString();
				string visiable=dataRows[rowID]["Visible"].ToString();
				string readOnly = dataRows[rowID]["ReadOnly"].ToString();
				// Visible must be exactly "T" or "F", case-sensitive. ReadOnly may be blank, "Y"
				// or "N"; anything else throws.
				if(!visiable.Equals("T") && !visiable.Equals("F"))
				{
                    throw new ChineseFieldsNameXmlException("Visible attribute of <Columns> must be 'T' or 'F'");
				}
                if (readOnly != null && !readOnly.Trim().Equals("") && !readOnly.Equals("Y") && !readOnly.Equals("N"))
				{
				    throw new ChineseFieldsNameXmlException("<ReadOnly> of <Columns> must be 'Y' or 'N'");
				}
				if(visiable.Equals("T"))
				{
					// A column with a ReferenceTable uses the lookup constructor, which loads that
					// table. Its edit template uses the configured EditControl only when the
					// command is "Edit"; otherwise it falls back to a TextBox.
					if(!referenceName.Equals(""))
					{
						templeteColumn.ItemTemplate=new DataGridTemplate10(columnName, displayControl, columnType, 
							referenceName, textField, valueField, columnWitdh, readOnly);
                        if (command != null && command.Equals("Edit"))
						    templeteColumn.EditItemTemplate=new DataGridTemplate10(columnName, editControl, columnType,
							    referenceName, textField, valueField, columnWitdh, readOnly);
                        else
						    templeteColumn.EditItemTemplate=new DataGridTemplate10(columnName, "TextBox", columnType,
							    referenceName, textField, valueField, columnWitdh, readOnly);
					}
					else
					{
						// Columns without a reference table take their display and edit controls
						// straight from DisplayControl and EditControl.
						templeteColumn.ItemTemplate=new DataGridTemplate10(columnName, displayControl,columnType, columnWitdh, readOnly);
						templeteColumn.EditItemTemplate=new DataGridTemplate10(columnName, editControl,columnType, columnWitdh, readOnly);
					}
					// The header cell shows the ChineseName value, not the column name.
					templeteColumn.HeaderTemplate=new DataGridTemplate10(chineseName,"Header",columnType, columnWitdh, readOnly);        
					// Opens a group when this column has a group name and no group is pending. If
					// a column that closed an earlier group is still waiting, its plain cell is
					// written first. Example: A and B in group G, then C and D without a group. A
					// opens G with count 1 and B raises it to 2. C writes the G cell with colspan
					// 2 and is held back. D writes C's cell, then its own.
					if(!headerGroupName.Equals("") &&  lastHeaderGroupName.Equals(""))
					{
						if(isEmptyHeaderGroup &&  lastHeaderGroupName.Equals(""))
						{
							hdGroupText.Append("<td>"+ lastColumnName +"</td>");
							isEmptyHeaderGroup=false; //這裏一定要重設
						}
                        columnNumber = 1;
						totalButtonWith+= columnWitdh;
						lastHeaderGroupName=headerGroupName;
						isEmptyHeaderGroup=false;
					}
					else if(headerGroupName.Equals(lastHeaderGroupName) && !headerGroupName.Equals(""))
					{
						// Continues the pending group. When the previous column closed another
						// group and started this one, that column was never counted, so the count
						// jumps by 2. Example: G1 then B and C in G2. B writes G1's cell, and C
						// sets G2's count to 2.
						if(isEmptyHeaderGroup)
						{
                            columnNumber += 2;    //若前一個欄位標題群組為null，columnNumber須再加1（因為最後一個欄位須捨去）
						}else
						{
						     totalButtonWith+= columnWitdh;                      
							 columnNumber++;     
						}    
						isEmptyHeaderGroup=false;
					}
					else if((columnNumber > 0))
					{
						// The column leaves the pending group. The group's cell is written with
						// its count as colspan. This column is only remembered, because it may
						// start the next group or need its own plain cell later.
						hdGroupText.Append("<td Align='CENTER' colspan='"+ columnNumber.ToString()+"'>"+ lastHeaderGroupName +"</td>");
						lastHeaderGroupName=headerGroupName;
						lastColumnName=columnName;
						columnNumber =0;
						isEmptyHeaderGroup=true;
					}else{
						// No group is pending and the column has none. A held-back column gets its
						// cell first, then this column gets a plain cell.
						if(isEmptyHeaderGroup &&  lastHeaderGroupName.Equals(""))
						{
							hdGroupText.Append("<td>"+ lastColumnName +"</td>");
                            isEmptyHeaderGroup=false;
						}
						 isEmptyHeaderGroup=false;
						 columnNumber =0;
						 hdGroupText.Append("<td>"+ columnName +"</td>");
					}
				
					// When the last configuration row is visible, whatever is still pending is
					// flushed: an open group's spanning cell, or the held-back column's plain
					// cell.
					if(rowID == dataRows.Length-1)
					{
						if(columnNumber >0)hdGroupText.Append("<td Align='CENTER' colspan='"+ columnNumber.ToString()+"'>"+ lastHeaderGroupName +"</td>");
						else if(isEmptyHeaderGroup) hdGroupText.Append("<td>"+ columnName +"</td>");
					}
					headerTextBuilder.Append("<td><span style=\"width:" + columnWitdh + "px;\">" + columnName + "</span></td>");
					
					// Columns are appended after any already in the grid; WebDataGridAudiBase
					// removes earlier generated ones before calling.
					dataGrid.Columns.Add(templeteColumn);
				}
			}
		}
	}
}
