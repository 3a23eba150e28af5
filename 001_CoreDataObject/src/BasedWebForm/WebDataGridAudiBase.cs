/*
 * Ties a DataGrid to one database table for listing, editing and saving rows on a Web Forms page.
 * The current result set and its SQL are kept in Session under keys built from the page type name,
 * the configuration table name and a suffix. The constructor wires a SchemaDataObject, a
 * WebBasedUiCoordinator over the form or detail container, and a WebBasedDataChecker, then shows a
 * blank placeholder table when Session holds no data. The QueryData overloads load a table, store
 * it and rebind through BindDataGridData, which regenerates the columns with
 * DataGridColumnGenerate10. On a postback, RequestForm must run before DataGridItemCommand handles
 * Edit or Update, because those rebuild edited values from the form keys it captures.
 */
using System;
using System.Collections.Specialized;
using System.Data;
using System.Drawing;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Configuration;
using Core.DataObject.DataCheck;
using Core.DataObject.UiCoordinator;

namespace Core.DataObject.BasedWebForm
{
    ///<summary>
    /// 提供Web UI上使用Datagrid進行資料庫維護（包含新增、查詢、修改、刪除）的基底類別。
    ///</summary>
    public class WebDataGridAudiBase : IWebDataGridAudi, IDisposable
    {
        #region IWebDataGridAudi 成員
        /// <summary>
        /// Data格狀表格物件。
        /// </summary>
        private System.Web.UI.WebControls.DataGrid dataGrid;
        /// <summary>
        /// 頁面物件。
        /// </summary>
        private Page page;
        /// <summary>
        /// 頁面名稱字串。
        /// </summary>
        private string pageName;
        /// <summary>
        /// 包含此物件的ＵＩ控制項。
        /// </summary>
        private Control formControl;
        /// <summary>
        /// 包含此物件的DetailBased控制項。
        /// 請注意如不放在當DetailBased中，則使用requery時，Form裏
        /// 所有控制項都要重新初始化，包括有關連、通常不會变的值。
        /// </summary>
        private Control detailBasedControl;

        /// <summary>
        /// 資料表格物件。
        /// </summary>
        private DataTable dataTable;
        /// <summary>
        /// DataGrid物件中每一個欄位名稱。
        /// </summary>
        private string[] dataGridColumns;
        /// <summary>
        /// DataGrid物件中的資料。
        /// </summary>
        private NameValueCollection dataGridItemData;
        /// <summary>
        /// DataGrid物件中的欄位標題。
        /// </summary>
        private string dataGridItemCellHeader;

        /// <summary>
        /// 如DataGrid物件中某一個欄位有按下’修改’時，其值為” Edit”，否則為””。
        /// </summary>
        private string commandName;
        /// <summary>
        /// 標題文字
        /// </summary>
        private string headerText;

        /// <summary>
        /// 包含schema的資料物件。
        /// </summary>
        private SchemaDataObject basedDataObject;
        /// <summary>
        /// Ｗeb UI的協調物件。
        /// </summary>
        private WebBasedUiCoordinator uiCordinator;
        /// <summary>
        /// 作資料庫檢查之資料物件。
        /// </summary>
        private WebBasedDataChecker dataChecker;
        /// <summary>
        /// 儲存資料的資料表名稱。
        /// </summary>
        private string tableName;
        /// <summary>
        /// 配置的資料表名稱。
        /// </summary>
        private string configTableName;
        /// <summary>
        /// 資料行（Row）。
        /// </summary>
        private System.Data.DataRow[] dataRows;
        /// <summary>
        /// 使用者存取權限的資料表。
        /// </summary>
        private System.Data.DataTable userPermissionData;

        /// <summary>
        /// ID of the top-level page control that InitDataObject uses as the form container when no
        /// detail control is given.
        /// </summary>
        private string formID = "form1";
        ///<summary>
        /// 屬性值XML的反組序列化編碼字串。
        ///</summary>
        private readonly char[] seperators = { ':' };
        /// <summary>
        /// 表格欄位建構物件。
        /// </summary>
        private DataGridColumnGenerate10 dataGridColumnGenerate = new DataGridColumnGenerate10();


        ///<summary>
        /// 指定FormId屬性。
        ///</summary>
        public string uiFromId
        {
            // The form lookup happens in the constructor, so setting this afterwards does not
            // change the container already found.
            set
            {
                formID = value;
            }
        }

        /// <summary>
        /// 建立提供Web UI上使用DataGrid進行資料庫維護的群組物件。
        /// </summary>
        /// <param name="newDataGrid">DataGrid物件。</param>
        /// <param name="newDatabaseTableName">資料庫表格名稱。</param>
        /// <param name="newConfigurationTableName">配置檔表格名稱。</param>
        /// <param name="newPage">頁面物件。</param>
        public WebDataGridAudiBase(DataGrid newDataGrid,
                                        string newDatabaseTableName,
                                        string newConfigurationTableName,
                                        Page newPage) : this(newDataGrid, newDatabaseTableName, newConfigurationTableName, newPage, null)
        {
        }

        /// <summary>
        /// 建立提供Web UI上使用DataGrid進行資料庫維護的群組物件。
        /// </summary>
        /// <param name="newDataGrid">DataGrid物件。</param>
        /// <param name="newDatabaseTableName">資料庫表格名稱。</param>
        /// <param name="newConfigurationTableName">配置檔表格名稱。</param>
        /// <param name="newPage">頁面物件。</param>
        /// <param name="newDetailBasedControl">群組控制項物件。</param>
        public WebDataGridAudiBase(DataGrid newDataGrid,
            string newDatabaseTableName,
            string newConfigurationTableName,
            Page newPage, Control newDetailBasedControl)
        {
            // Fields are assigned before InitDataObject, which reads tableName, configTableName,
            // page and detailBasedControl.
            detailBasedControl = newDetailBasedControl;
            dataGrid = newDataGrid;
            tableName = newDatabaseTableName;
            configTableName = newConfigurationTableName;
            page = newPage;
            // The data checker exists only after InitDataObject, so CheckData must come after it.
            InitDataObject();
            //開發階段的Data Check
            dataChecker.CheckData();

            // Session keys join the page type name, "_", the configuration table name and a
            // suffix. For example, type T with config Orders gives "T_OrdersDataTable" and
            // "T_OrdersDataSql".
            pageName = page.GetType().ToString() + "_";
            // Columns declared in markup are counted so BindDataGridData removes only the
            // generated ones above this index.
            initialDataGridColumnNumber = dataGrid.Columns.Count;
            dataTable = (DataTable)page.Session[pageName + configTableName + DATA_TABLE];
            // With nothing stored yet, the grid shows a blank layout table with emptyRowCount
            // rows, still 10 at this point. BindDataGridData stores that placeholder in Session,
            // so the key is reset to null and later requests do not treat it as query data.
            if (dataTable == null)
            {
                CreateEmptyDataTable();
                BindDataGridData(emptyDataTable);
                page.Session[pageName + configTableName + DATA_TABLE] = null;
            }
        }

        ///<summary>
        /// 初始化DataGrid Data Item格的事件
        ///</summary>
        /// <param name="e">DataGridCommandEventArgs.</param>
        public void DataGridItemCommand(DataGridCommandEventArgs e)
        {
            // commandName is set before rebinding so DataGridColumnGenerate10 gives referenced
            // columns their configured edit control instead of a TextBox.
            if (e.CommandName.Equals("Edit"))
            {
                commandName = "Edit";
                //設定Datagrid在修改模式
                dataGrid.EditItemIndex = e.Item.ItemIndex;
                // The table is read back from Session because this object is rebuilt on every
                // request.
                dataTable = (DataTable)page.Session[pageName + configTableName + DATA_TABLE];                
                //由於欄位不是固定（有可能是下拉表格，及CheckBox），所以產生控制項
                BindDataGridData(dataTable);
                DataGridItem currentRow = dataGrid.Items[e.Item.ItemIndex];
                ControlCollection controlCollection = new ControlCollection(page);
                // Posted keys from index shiftColumnCount (2) on are rebuilt as TextBoxes for the
                // checker. dataGridColumns and dataGridItemCellHeader must already be set by
                // RequestForm.
                for (int i = shiftColumnCount; i < dataGridColumns.Length; i++)
                {
                    
                    // A key is kept when its second ':' part occurs past position 0 in the edited
                    // row's header. Example: key "DataGrid1:_ctl3:Price" against header
                    // "DataGrid1__ctl3" finds "_ctl3" at index 10, so the key is kept. Its third
                    // part, Price, becomes the control ID.
                    if (dataGridItemCellHeader.LastIndexOf(dataGridColumns[i].Split(seperators)[1]) > 0)
                    {
                        TextBox t = new TextBox();
                        t.ID = dataGridColumns[i].Split(seperators)[2];
                        t.Text = dataGridItemData[dataGridColumns[i]].ToString();
                        controlCollection.Add(t);

                    }
                }

                //由於欄位Layout藉由DataGrid的CommandArgs 無法取得，所以改利用dataGridItemCellHeader的欄位去存取。
                //在Data檢查方面，.Net的Validation Control也由於有使用EditItemTemplate用到重複欄位名稱而無法完成利用ＣｌｉｅｎｔＩＤ配置
                //故暫時不用，改由自身機制完成。
                dataChecker.DataGridItemCellHeader = dataGrid.ClientID + "__ctl" + (e.Item.ItemIndex + checkShiftCount).ToString();
                // Row control client IDs carry the grid ClientID plus "__ctl" and the item index
                // offset by checkShiftCount. For example, item 0 with offset 2 gives ClientID +
                // "__ctl2".
                dataChecker.DataGridControlCollection = controlCollection;
                dataChecker.ConfigurationTableName = configTableName;
                // The checker receives the rebuilt controls and the configuration table before
                // generating its checks.
                dataChecker.CheckDataGridItemData();

                //在Update指令的Button object裡加入script事件
                if (shiftColumnCount == 2)
                    ((Button)dataGrid.Items[e.Item.ItemIndex].Cells[0].Controls[0]).Attributes.Add("onclick",
                        "javascript:return checkData();");
                else
                    ((Button)dataGrid.Items[e.Item.ItemIndex].Cells[1].Controls[0]).Attributes.Add("onclick",
                        "javascript:return checkData();");
                //設置欄位不可見。
                dataGrid.Columns[0].Visible = false;
               
            }else if (e.CommandName.Equals("Update"))
            {
                //執行更新
                UpdateData(e);
                //關閉修改模式
                dataGrid.EditItemIndex = -1;
                //重新Bind Data
                dataTable = (DataTable)page.Session[pageName + configTableName + DATA_TABLE];      
                // UpdateData already bound the reloaded table without regenerating columns. This
                // second bind rebuilds the columns now that no row is in edit mode.
                BindDataGridData(dataTable);
            }
            else if (e.CommandName.Equals("Cancel"))
            {
                //關閉修改模式
                dataGrid.EditItemIndex = -1;
                //重新Bind Data
                dataTable =   (DataTable)page.Session[pageName + configTableName + DATA_TABLE];      
                // Cancel discards edits by rebinding the stored table with edit mode off.
                BindDataGridData(dataTable);
            }
            else if (e.CommandName.Equals("SelectedItem"))
            {
                // DataSetIndex indexes the full table across pages, unlike ItemIndex, so the right
                // row is shown even on later grid pages.
                dataTable = (DataTable)page.Session[pageName + configTableName + DATA_TABLE];      
                BindDataGridData(dataTable);
                //顯示該行的相關資訊。
                if (detailBasedControl == null)
                {
                    // The coordinator is pointed at whichever container holds the detail controls
                    // before displaying the row.
                    uiCordinator.ChildControls = formControl.Controls;
                }
                else
                {
                    uiCordinator.ChildControls = detailBasedControl.Controls;
                }
                uiCordinator.DisplayDataToUI(dataTable.Rows[e.Item.DataSetIndex]);
            }
            else if (e.CommandName.Equals("Delete"))
            {
            }

        }

        /// <summary>
        /// 將資料顯示於ＵＩ上。
        /// </summary>
        /// <param name="newDataRow">資料行。</param>
        public void DisplayDataToUi(DataRow newDataRow)
        {
            // Shows the given row in the detail controls through the coordinator.
            uiCordinator.DisplayDataToUI(newDataRow);
        }

        /// <summary>
        /// 清除UI上資料。
        /// </summary>
        public void ClearDataToUi()
        {
            // Clears the detail controls through the coordinator.
            uiCordinator.ClearUiData();
        }

        /// <summary>
        /// 依照查詢條件建立DataGrid表格上內容，但不建立 Ｂｉｎｄｉｎｇ ＄＂ ｔｈｉｓ．Ｕｉ＂ 上的控制項。
        /// </summary>
        /// <param name="newSql">查詢條件。</param>
        public void QueryData(string newSql)
        {
            // This overload recreates the data object if needed and runs the caller's SQL without
            // touching the detail controls.
            if (basedDataObject == null)
            {
                basedDataObject = new SchemaDataObject(tableName);
            }
            dataTable = basedDataObject.GetDataTableBySql(newSql);
            page.Session[pageName + configTableName + DATA_SQL] = newSql;
            page.Session[pageName + configTableName + DATA_TABLE] = dataTable;
            //將DataTable物件塞進DataGrid物件。
            BindDataGridData(dataTable);
            // displayDefault starts false and is set true only by a Delete save, after which
            // queries also show a row in the detail controls.
            if (displayDefault && dataTable.Rows.Count > 0)
                uiCordinator.DisplayDataToUI(dataTable.Rows[0]);
            // Configuration rows are copied after binding so they reflect the configuration just
            // used.
            dataRows = dataGridColumnGenerate.ConfigurationDataRows;
        }

        /// <summary>
        /// 依照查詢條件建立DataGrid表格上內容，預設為該DataGrid表格上每一欄位中的資料不為NULL者，
        /// ＤａｔａＧｒｉｄ表格上的第0行(索引值）。
        /// 並將 Ｂｉｎｄｉｎｇ ＄＂ ｔｈｉｓ．Ｕｉ＂ 上的控制項內容設定成跟此Datagrid的查詢條件相關資料。
        /// </summary>
        /// <returns>傳回more，detailBased的查詢條件。</returns>
        public string QueryData()
        {
            // Same as QueryData(0): when displayDefault is on, the first row is shown.
            return QueryData(0);

        }

        /// <summary>
        /// 依照查詢條件建立DataGrid表格上內容。
        /// 並將 Ｂｉｎｄｉｎｇ ＄＂ ｔｈｉｓ．Ｕｉ＂ 上的控制項內容設定成跟此Datagrid的查詢條件相關資料。
        /// </summary>
        /// <param name="rowIndex">DataGrid表格上的行索引值。</param>
        /// <returns>傳回more，detailBased的查詢條件。</returns>
        public string QueryData(int rowIndex)
        {
            // The coordinator builds the query from the current UI controls. Its ExecutedSql is
            // then run here and saved for later reloads. When displayDefault is on and rows exist,
            // rowIndex must be below the row count.
            uiCordinator.Query(false);
            string sql = uiCordinator.ExecutedSql;
            dataTable = basedDataObject.GetDataTableBySql(sql);
            page.Session[pageName + configTableName + DATA_SQL] = sql;
            page.Session[pageName + configTableName + DATA_TABLE] = dataTable;
            //將DataTable物件塞進DataGrid物件。
            BindDataGridData(dataTable);           
            if (displayDefault && dataTable.Rows.Count > 0)
                uiCordinator.DisplayDataToUI(dataTable.Rows[rowIndex]);
            dataRows = dataGridColumnGenerate.ConfigurationDataRows;

            // The returned SQL lets a caller reuse the same conditions, for example for a detail
            // grid.
            return sql;
        }

        /// <summary>
        /// 依照newDataTable物件內容建立DataGrid表格上內容，不更動Binding ＄＂ ｔｈｉｓ．Ｕｉ＂ 上的控制項內容。
        /// </summary>
        /// <param name="newDataTable">傳入的DataTable。</param>
        public void QueryData(DataTable newDataTable)
        {
            // No SQL is stored for a passed-in table, so a later UpdateData reload falls back to
            // selecting the whole table.
            page.Session[pageName + configTableName + DATA_TABLE] = newDataTable;
            page.Session[pageName + configTableName + DATA_SQL] = null;
            //將DataTable物件塞進DataGrid物件。
            BindDataGridData(newDataTable);
            if (displayDefault && newDataTable.Rows.Count > 0)
                uiCordinator.DisplayDataToUI(newDataTable.Rows[0]);
            // Configuration rows come from the column generation just done.
            dataRows = dataGridColumnGenerate.ConfigurationDataRows;
        }

        /// <summary>
        /// 對資料進行存檔動作，而newCommand參數必須要對應到此Datagrid物件所含的AudiOperation列舉值。
        /// 例如：如以下定義一個有實做"ISavable"介面的DataGrid物件：
        /// <code>
        /// DataGridSavable dataGridSavable = new DataGridSavable();
        /// dataGridSavable.Save(AudiOperation.New | AudiOperation.Delete);
        /// </code>
        /// 如此一來，newCommand的傳入值為AudiOperation.New 或AudiOperation.Delete。
        /// 對於dataGridSavable物件的作業只能進行以上兩種Command的Save，
        /// 否者執行時期會送出Exception。
        /// </summary>
        /// <param name="newCommand">AudiOperation列舉值。</param>
        /// <returns></returns>
        public string SaveData(AudiOperation newCommand)
        {
            // The coordinator must see the current detail controls before it builds the insert,
            // update or delete.
            if (detailBasedControl == null)
            {
                uiCordinator.ChildControls = formControl.Controls;
            }
            else
            {
                uiCordinator.ChildControls = detailBasedControl.Controls;
            }
            // Only New, Update and Delete run an operation; any other value runs nothing and
            // returns whatever SQL the coordinator already holds.
            if (newCommand == AudiOperation.New)
                uiCordinator.Insert(true);
            else if (newCommand == AudiOperation.Update)
                uiCordinator.Update(true);
            else if (newCommand == AudiOperation.Delete)
            {
                // After a delete the detail controls are cleared, and displayDefault is switched
                // on so later queries fill them from the first row.
                uiCordinator.Delete(true);
                uiCordinator.ClearUiData();
                displayDefault = true;
            }
            //回傳CRUD的Sql語法
            return uiCordinator.ExecutedSql;
        }

        /// <summary>
        /// 利用資料庫表格的Schema訊息，從配置檔裏建置控製項Label內容，
        /// 如使用者有自定義建置控製項的Label內容，則不需執行此方法。
        /// </summary>
        public void BindDetailControlLabel()
        {
            //先取得配置檔裏的columnName和chineseName。
            DataRow[] dataRows = dataGridColumnGenerate.ConfigurationDataRows;

            // Needs configuration rows from an earlier bind. Only direct children of the container
            // are searched, not nested controls.
            for (int i = 0; i < dataRows.Length; i++)
            {
                string columnName = (string)dataRows[i]["ColumnName"];
                string columnChineseName = (string)dataRows[i]["ChineseName"];

                ControlCollection controlCollection;
                if (detailBasedControl == null)
                {
                    controlCollection = formControl.Controls;
                }
                else
                {
                    controlCollection = detailBasedControl.Controls;
                }

                foreach (Control c in controlCollection)
                {
                    // A control matches when it is exactly a Label and ControlNameMatcher accepts
                    // its ID for the column name.
                    if (c.GetType() == typeof(Label) && ControlNameMatcher.IsMatch(ControlType.WebLabel, columnName, c.ID))
                    {
                        ((Label)c).Text = columnChineseName;
                        // Only the first matching label per column gets the ChineseName text.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// 當DataGrid物件的PageIndex屬性值改變時的事件。
        /// </summary>
        /// <param name="e">DataGridPageChangedEventArgs物件</param>
        public void DataGridPageIndexChanged(DataGridPageChangedEventArgs e)
        {
            // The new page index is applied, then the stored table is rebound so the grid shows
            // that page.
            dataGrid.CurrentPageIndex = e.NewPageIndex;
            dataTable = (DataTable)page.Session[pageName + configTableName + DATA_TABLE];
            BindDataGridData(dataTable);
        }
        #endregion

         #region 自訂函數
        /// <summary>
        /// 配置檔表格名稱。
        /// </summary> 
        public string ConfigurationTableName
        {
            get { return configTableName; }
            set { configTableName = value; }
        }


        /// <summary>
        /// Web DataGrid object
        /// </summary>
        public System.Web.UI.WebControls.DataGrid DataGridObject
        {
            get { return dataGrid; }
            set { dataGrid = value; }
        }
        /// <summary>
        /// Web Page object
        /// </summary>
        public Page WebPage
        {
            get { return page; }
            set { page = value; }
        }
        /// <summary>
        /// 配置的Data Key Value。
        /// </summary>
        public DataRow[] ConfigurationDataRows
        {
            get { return dataRows; }
        }

        /// <summary>
        /// 由XML轉換出來的欄位標題群組字串。
        /// </summary>
        public string HeaderGroupText
        {
            // Reading this also copies the generator's plain header text into the headerText
            // field.
            get { headerText = dataGridColumnGenerate.HeaderText; return dataGridColumnGenerate.HeaderGroupText; }
        }

        /// <summary>
        /// 儲存資料的資料表。
        /// </summary>
        public string DatabaseTableName
        {
            get { return tableName; }
            set { tableName = value; }
        }

        /// <summary>
        /// 包含schema的資料物件。
        /// </summary>
        public SchemaDataObject DataObject
        {
            get { return basedDataObject; }
        }

       /// <summary>
        /// 設置ParentForm ID。
        /// </summary>
       public string ParentFormID
        {
            get { return formID; }
            set { formID = value; }
        }

        ///<summary>
        /// 設置空資料每一行的列數。
        ///</summary>
        public int EmptyDataRowCount
        {
            get { return emptyRowCount; }
            set { emptyRowCount = value; }
        }

        ///<summary>
        /// 取得控制主鍵欄位的javascript函數。
        ///</summary>      
        /// <returns>返回控制項名稱字串。</returns>
        public string KeyFieldEnableScript()
        {
            // Passes through the coordinator's script for enabling key fields.
            return uiCordinator.KeyFieldEnableScript();
        }

        /// <summary>
        /// Scans every posted form value for the buttons "修改" and "確定". It records the posted keys,
        /// their values and the clicked row's header prefix, which DataGridItemCommand and
        /// UpdateData use later. Example: key "DataGrid1:_ctl3:_ctl0" gives header
        /// "DataGrid1__ctl3". "修改" stores "Edit" in Session["Command"] and returns the key's first
        /// part; "確定" stores an empty command. If nothing matches, an empty string is returned; if
        /// several keys match, the last one decides.
        /// </summary>
        public string RequestForm(Page newPage)
        {
            string cmd = "";
            dataGridItemData = newPage.Request.Form;
            dataGridColumns = dataGridItemData.AllKeys;
            for (int i = 0; i < dataGridColumns.Length; i++)
            {
                if (dataGridItemData[dataGridColumns[i]].Equals("修改") ||
                    dataGridItemData[dataGridColumns[i]].Equals("確定"))
                {
                    dataGridItemCellHeader = dataGridColumns[i].Split(seperators)[0] + "_" + dataGridColumns[i].Split(seperators)[1];

                    //檢查其中一個欄位的Value是否是按下’修改’
					if(dataGridItemData[dataGridColumns[i]].Equals("修改") 
						|| dataGridItemData[dataGridColumns[i]].Equals("確定"))
                    {
                        if (dataGridItemData[dataGridColumns[i]].Equals("修改"))
                        {
                            page.Session["Command"] = "Edit";
                            cmd = dataGridColumns[i].Split(seperators)[0];
                        }
                        else
                            page.Session["Command"] = "";
                    }
                }
            }
            return cmd;
        }

        private void InitDataObject()
        {
            // The data object is created first because both the coordinator and the checker are
            // built on it.
            basedDataObject = new SchemaDataObject(tableName);

            if (detailBasedControl == null)
            {
                // Only the page's top-level controls are searched. If several share formID, the
                // last one wins because the loop does not break.
                foreach (Control c in page.Controls)
                {
                    if (c != null && c.ID != null && c.ID.Equals(formID))
                    {
                        formControl = c;
                    }
                }

                uiCordinator = new WebBasedUiCoordinator(basedDataObject, formControl.Controls);
            }
            else
            {
                uiCordinator = new WebBasedUiCoordinator(basedDataObject, detailBasedControl.Controls);
            }
           
            // The checker gets formID and the configuration table name as they stand at
            // construction time.
            dataChecker = new WebBasedDataChecker(page, formID,
               basedDataObject, configTableName);
            
        }


        /// <summary>
        /// 將資料填入DataGrid物件上。
        /// </summary>
        /// <param name="newTable">DataTable資料表格物件。</param>
        private void BindDataGridData(DataTable newTable)
        {
            // The data source is set first; DataBind at the end uses it together with the
            // regenerated columns.
            dataGrid.DataSource = newTable;

            //依XML檔案設定的格式來產生資料表格。
            dataGridColumnGenerate.ConfigurationTableName = configTableName;
            //移除DataGrid的所有欄位
            for (int i = dataGrid.Columns.Count - 1; i >= initialDataGridColumnNumber; i--)
            {
                // Generated columns are removed from the end back to the markup count, so removal
                // never shifts the columns still to be removed.
                dataGrid.Columns.RemoveAt(i);
            }
            //依XML檔案設定的格式來載入資料表格。
            dataGridColumnGenerate.GenerateDataGridColumnsFromXML(dataGrid, commandName, newTable);

            // Binding happens after regeneration so the new templates render the rows.
            dataGrid.DataBind();
            // Storing the bound table keeps Session in step with what the grid shows.
            page.Session[pageName + configTableName + DATA_TABLE] = newTable;
        }

        /// <summary>
        /// 更新DataGrid中修改的資料行，並重新載入資料表格。
        /// </summary>
        /// <param name="e">DataGridCommandEventArgs物件。</param>
        private void UpdateData(DataGridCommandEventArgs e)
        {
            // Edited values are rebuilt from the posted keys captured by RequestForm, starting at
            // index checkShiftCount. They are selected by the same header match used for Edit.
            DataGridItem currentRow = dataGrid.Items[e.Item.ItemIndex];
            ControlCollection controlCollection = new ControlCollection(page);
            string sql;
            //將修改後的欄位值收集成控制項。
            for (int i = checkShiftCount; i < dataGridColumns.Length; i++)
            {
                if (dataGridItemCellHeader.LastIndexOf(dataGridColumns[i].Split(seperators)[1]) > 0)
                {
                    TextBox t = new TextBox();
                    t.ID = dataGridColumns[i].Split(seperators)[2];
                    t.Text = dataGridItemData[dataGridColumns[i]].ToString();
                    controlCollection.Add(t);
                }
            }

            // The coordinator builds its update from the rebuilt TextBoxes. The SQL left in
            // ExecutedSql is then run through ExecuteNonQuery.
            uiCordinator.ChildControls = controlCollection;
            uiCordinator.Update(false);
            sql = uiCordinator.ExecutedSql;
            basedDataObject.ExecuteNonQuery(sql);

            //重新載入資料表格。
            string reloadSql = (string)page.Session[pageName + configTableName + DATA_SQL];
            // The reload uses the last saved query, or the whole table when none was stored.
            dataTable = basedDataObject.GetDataTableBySql(reloadSql ?? "Select * From " + tableName);
            page.Session[pageName + configTableName + DATA_TABLE] = dataTable;
            // Binding here does not regenerate columns; DataGridItemCommand rebinds again through
            // BindDataGridData afterwards.
            dataGrid.EditItemIndex = -1;
            dataGrid.DataSource = dataTable;
            dataGrid.DataBind();
        }

        /// <summary>
        /// 檢查這個Page是否含有任何權限設置，
        /// </summary>
        private void SetUserPermission()
        {
            //取得prePage的class name
            string pageClass = page.GetType().ToString();
            ////取得user name
            string idName = page.User.Identity.Name;

            //取得user有繫結的roleName，目前只作陣列時的權限管理(can't inherit)，如XXDDDDD此類角色名稱集合(inherit)。
            string[] roleNames = Roles.GetRolesForUser(idName);
            // Builds an SQL IN list of "*", the user name and every role, with single quotes
            // doubled. Example: user u with roles A and B gives "'*', 'u', 'A', 'B'".
            StringBuilder roleNameBuilder = new StringBuilder();
            roleNameBuilder.Append("'*', '" + idName.Replace("'", "''") + "', ");
            for (int i = 0; i < roleNames.Length; i++)
            {
                roleNameBuilder.Append("'" + roleNames[i].Replace("'", "''") + "', ");
            }
            string strRoleNames = roleNameBuilder.ToString();
            // The fixed prefix always contains ", ", so the trailing separator is always removed.
            if (strRoleNames.Length > 0 && strRoleNames.IndexOf(", ") > 0)
            {
                //把最後的", '移除。
                strRoleNames = strRoleNames.Substring(0, strRoleNames.Length - 2);
            }

            // Reads the distinct control names and types granted to this page class for any of
            // those names.
            userPermissionData =
                (System.Data.DataTable)basedDataObject.GetDataTableBySql(
                "Select Distinct ControlName, ControlType From UserPermission " +
                "Where ClassID = '" + pageClass.Replace("'", "''") + "' and RoleUserName in (" + strRoleNames + ") ");

            //取得所有ControlsName，如果有符合的名稱則將Control關閉。
            ControlCollection controlCollection;
            if (detailBasedControl == null)
            {
                controlCollection = formControl.Controls;
            }
            else
            {
                controlCollection = detailBasedControl.Controls;
            }

            // Each permission row is applied to each container control in turn. A control whose
            // ClientID equals the row's name is enabled; any other is disabled. The final state
            // comes from the last row applied.
            foreach (Control c in controlCollection)
            {
                for (int i = 0; i < userPermissionData.Rows.Count; i++)
                {
                    //比對“表單中的此控制項是否有存在權限清單裏的”，如有則Enable打開。

                    string controlName = (string)userPermissionData.Rows[i]["ControlName"];
                    string controlType = (string)userPermissionData.Rows[i]["ControlType"];

                    if (c.ClientID.Equals(controlName))
                    {
                        SetControlEnabled(c, controlType, true);
                    }                       
                    else
                    {
                        SetControlEnabled(c, controlType, false);
                    }
                }
            }
        }


        /// <summary>
        /// controlType is a full type name string, and only Button, DropDownList and TextBox are
        /// handled; other types are left alone. Disabled drop-downs and text boxes turn light grey,
        /// and enabled ones white.
        /// </summary>
        private static void SetControlEnabled(Control control, string controlType, bool isEnabled)
        {
            if(controlType.Equals("System.Web.UI.WebControls.Button"))
            {
                ((Button)control).Enabled = isEnabled;       
            }else
                if (controlType.Equals("System.Web.UI.WebControls.DropDownList"))
                {
                    ((DropDownList)control).Enabled = isEnabled;
                    ((DropDownList)control).BackColor = isEnabled ? Color.White : Color.LightGray;

                }
                else if (controlType.Equals("System.Web.UI.WebControls.TextBox"))
                {
                    ((TextBox)control).Enabled = isEnabled;
                    ((TextBox)control).BackColor = isEnabled ? Color.White : Color.LightGray;
                }
        }
         #endregion
        #region IDisposable 成員

        public void Dispose()
        {
            // Releases the schema data object created in InitDataObject.
            basedDataObject.Dispose();
        }

        #endregion
        #region Class Field
        /// <summary>
        /// 空的資料表格。
        /// </summary>
        private DataTable emptyDataTable = null;
        /// <summary>
        /// 資料表格常數。
        /// </summary>
        private const string DATA_TABLE = "DataTable";
        /// <summary>
        /// 查詢語法常數。
        /// </summary>
        private const string DATA_SQL = "DataSql";
        ///<summary>
        /// DataGrid Position的設定。
        ///<summary>
        private int shiftColumnCount = 2;
        ///<summary>
        /// 檢查DataGrid中Update的設定。
        ///<summary>
        private int checkShiftCount = 2;

        /// <summary>
        /// Set in the constructor to the count of markup-declared columns.
        /// </summary>
        private int initialDataGridColumnNumber = 0;
        
        /// <summary>
        /// 設定空資料每一行的列數。
        /// </summary>
        private int emptyRowCount = 10;
        /// <summary>
        ///　同樣作業條件的查詢結果是否要顯示第一行的第一個欄位值
        /// </summary>
        private bool displayDefault = false;

        /// <summary>
        /// Re-reads the same XML configuration as DataGridColumnGenerate10 to get this table's
        /// configuration rows. It then builds a table with one string column per configured name
        /// and emptyRowCount blank rows.
        /// </summary>
        private void CreateEmptyDataTable()
        {
            emptyDataTable = new DataTable();
            DataSet configDataSet = new DataSet();

            //檢查顯示資料的欄位設定檔。
            if (configTableName != null && !configTableName.Equals(""))
            {
                //取得欄位設定的路徑。
                string configFilePath = ConfigurationManager.AppSettings["FieldConfigurationPath"];

                //載入欄位設定檔。
                configDataSet.ReadXml(configFilePath);

                //將欄位設定載入到DataTable。
                for (int j = 0; j < configDataSet.Tables[0].Rows.Count; j++)
                {
                    string xmlTableName = (string)configDataSet.Tables[0].Rows[j]["TableName"];
                    if (xmlTableName.Equals(configTableName))
                    {
                        // The matching configuration rows are kept in the dataRows field, the same
                        // field ConfigurationDataRows exposes.
                        dataRows = configDataSet.Tables[1].Select("Table_ID=" + configDataSet.Tables[0].Rows[j][0].ToString());
                        break;
                    }
                }
            }

            //將DATAROW的欄位設定到DataTable。
            for (int i = 0; i < dataRows.Length; i++)
            {
                string columnName = dataRows[i]["ColumnName"].ToString();

                // Columns added by name alone are string-typed. A name repeated in the
                // configuration makes Add throw.
                emptyDataTable.Columns.Add(columnName);
            }

            //加入幾行空資料
            for (int i = 0; i < emptyRowCount; i++)
            {
                // Blank rows give the grid visible empty lines before any query.
                emptyDataTable.Rows.Add(emptyDataTable.NewRow());
            }

            // AcceptChanges marks the blank rows as unchanged, so they do not count as pending
            // additions.
            emptyDataTable.AcceptChanges();
        }

        #endregion
    }
}
