/*
 * Provides per-session data access for ASP.NET Web Forms pages, with all state held in static
 * dictionaries keyed by session id. A constructor records the page, the input view, the table name
 * and any list-query SQL for the page's session. Initial then builds a SchemaDataObject, a
 * WebBasedUiCoordinator and a WebBasedEnhancedDataChecker for that session. The Query overloads
 * that take a session id either run the stored list SQL or let the coordinator build SQL from its
 * inputs, and the session's data object executes the result. SaveData routes inserts, updates and
 * deletes through the coordinator, and the Bind helpers prepare tables for binding. Because every
 * instance shares the dictionaries, ClearResourceBySessionID is the only code here that removes a
 * session's entries.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;
using System.Data.SqlClient;
using System.Resources;

namespace Core.DataObject.DataSourceSupport
{
    /// <summary>
    /// WebAudiBase 的摘要描述。
    /// </summary>
    public class WebAudiBase : IAudiBase
    {
        #region 實作介面
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <returns>讀取的結果</returns>
        public DataTable Query()
        {
            // Always throws, whatever overload of this group is called; only the overloads taking
            // a session id are usable, because every per-session object is found by that id.
            throw new Exception("This method is obsolete!");
        }
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <param name="key1">一個key值包含一個欄位</param>
        /// <returns>讀取的結果</returns>
        public DataTable Query(object key1)
        {
            throw new Exception("This method is obsolete!");
        }
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <param name="key1">一個key值包含二個欄位</param>
        /// <param name="key2">一個key值包含二個欄位</param>
        /// <returns>讀取的結果</returns>
        public DataTable Query(object key1, object key2)
        {
            throw new Exception("This method is obsolete!");
        }
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <param name="key1">一個key值包含三個欄位</param>
        /// <param name="key2">一個key值包含三個欄位</param>
        /// <param name="key3">一個key值包含三個欄位</param>
        /// <returns>讀取的結果</returns>
        public DataTable Query(object key1, object key2, object key3)
        {
            throw new Exception("This method is obsolete!");

        }
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <param name="sessionID">識別用值(目前為 session id)</param>
        /// <returns>讀取的結果</returns>
        public DataTable Query(string sessionID)
        {
            // The session must already be registered by a constructor, since the dictionary
            // indexer throws KeyNotFoundException for an unknown id.
            string sql;
            // With no stored list SQL, the SQL comes from the coordinator; otherwise the stored
            // list SQL is run exactly as given.
            if (dictGridViewQuerySql[sessionID] == null || dictGridViewQuerySql[sessionID].Equals(""))
            {
                // When a constructor set the list-SQL flag to true, an empty list SQL is rejected
                // here instead of falling back to a query built by the coordinator.
                if (dictIsUsingListQuerySql[sessionID])
                    throw new WebAudiBaseException("SetListQuerySql() needs to be called before query!");
                // The coordinator builds its query, and the SQL it used is read back from
                // ExecutedSql.
                dictUiCoordinator[sessionID].Query(false);

                sql = dictUiCoordinator[sessionID].ExecutedSql;
            }
            else
            {
                sql = dictGridViewQuerySql[sessionID];
            }
            // Both branches meet here: the session's data object runs the chosen SQL, and the
            // table goes back to the caller, such as an ObjectDataSource select method that gets
            // the session id as its first parameter.
            DataTable dt = dictBasedDataObject[sessionID].GetDataTableBySql(sql);
            return dt;
        }
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <param name="sessionID">識別用值(目前為 session id)</param>
        /// <param name="key1">一個key值包含一個欄位</param>
        /// <returns>讀取的結果</returns>
        public DataTable Query(string sessionID, object key1)
        {
            // Keys are packed into an array. QueryByKeys returns a one-row blank table when the
            // first key is null, so a form with no selected record still has a row to bind.
            return QueryByKeys(sessionID, new object[] { key1 });
        }
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <param name="sessionID">識別用值(目前為 session id)</param>
        /// <param name="key1">一個key值包含二個欄位</param>
        /// <param name="key2">一個key值包含二個欄位</param>
        /// <returns>讀取的結果</returns>
        public DataTable Query(string sessionID, object key1, object key2)
        {
            return QueryByKeys(sessionID, new object[] { key1, key2 });
        }
        /// <summary>
        /// 查詢單一筆
        /// </summary>
        /// <param name="sessionID">識別用值(目前為 session id)</param>
        /// <param name="key1">一個key值包含三個欄位</param>
        /// <param name="key2">一個key值包含三個欄位</param>
        /// <param name="key3">一個key值包含三個欄位</param>
        /// <returns>讀取的結果</returns>
        public DataTable Query(string sessionID, object key1, object key2, object key3)
        {
            return QueryByKeys(sessionID, new object[] { key1, key2, key3 });
        }
        /// <summary>
        /// 資料搜尋條件取得
        /// </summary>
        /// <returns>搜尋條件</returns>
        public string GetQueryCondition()
        {
            // Uses the session recorded by a constructor. The empty constructor leaves it null, so
            // an instance built that way throws here.
            if (inSessionID == null || inSessionID.Equals(""))
                throw new WebAudiBaseException();
            return dictUiCoordinator[inSessionID].GetQueryCondition();
        }
        /// <summary>
        /// 資料搜尋於指定 Controls
        /// </summary>
        /// <param name="controlIDs">Control id 陣列</param>
        /// <returns>搜尋條件</returns>
        public string GetQueryCondition(string[] controlIDs)
        {
            if (inSessionID == null || inSessionID.Equals(""))
                throw new WebAudiBaseException();
            return dictUiCoordinator[inSessionID].GetQueryCondition(controlIDs);
        }
        /// <summary>
        /// 儲存錄入資料
        /// </summary>
        /// <param name="sessionID">識別用值(目前為 session id)</param>
        /// <param name="newCommand">指定資料操作模式的類型</param>
        /// <returns>執行的結果</returns>
        public string SaveData(string sessionID, Core.DataObject.BasedWebForm.AudiOperation newCommand)
        {
            // Only New, Update and Delete are handled. Any other operation changes nothing and
            // returns whatever ExecutedSql already held.
            if (newCommand == BasedWebForm.AudiOperation.New)
                dictUiCoordinator[sessionID].Insert(true);
            else if (newCommand == BasedWebForm.AudiOperation.Update)
                dictUiCoordinator[sessionID].Update(true);
            else if (newCommand == BasedWebForm.AudiOperation.Delete)
            {
                dictUiCoordinator[sessionID].Delete(true);
                // After a delete the coordinator also clears the input controls. Insert and update
                // leave them as they are.
                dictUiCoordinator[sessionID].ClearUiData();
            }
            // The return value is the SQL the coordinator recorded for the operation, not a status
            // text.
            return dictUiCoordinator[sessionID].ExecutedSql;
        }
        /// <summary>
        /// Dropdownlist 的資料繫結
        /// 讀取資料集的時候需要真實的第一筆資料，故目前考慮，暫時不修改此程式。
        /// </summary>
        /// <param name="sql">查詢DropDownList資料的SQL語法</param>
        /// <returns></returns>
        public DataTable BindDropDownList(string sql)
        {
            // Needs non-empty SQL. It runs through this instance's SimpleDataObject rather than a
            // session's data object, so it also works on an instance made with the empty
            // constructor.
            if(sql == null || sql.Equals(""))
                throw new BindDropDownListException("SQL is null!");
            DataTable dt = sdo.GetDataTableBySql(sql);
            // A blank row goes in at index 0 so the list starts with an empty choice; for example,
            // rows A, B become (blank), A, B.
            DataRow dr = dt.NewRow();
            dt.Rows.InsertAt(dr, 0);
            return dt;
        }
        /// <summary>
        /// Dropdownlist 的資料繫結
        /// </summary>
        /// <param name="dataTable">存放DropDownList資料的DataTable</param>
        /// <returns></returns>
        public DataTable BindDropDownList(DataTable dataTable){
            if (dataTable == null)
                throw new BindDropDownListException("DataTable is null!");

            // If the first cell of row 0 is already DBNull, the table counts as already having its
            // blank row and comes back unchanged, so binding twice does not add a second blank.
            if (dataTable.Rows.Count > 0 && dataTable.Rows[0][0] == DBNull.Value)
                return dataTable;

            DataRow dr = dataTable.NewRow();
            dataTable.Rows.InsertAt(dr, 0);
            return dataTable;
        }
        /// <summary>
        /// 3-Layered DataGrid的資料繫結
        /// </summary>
        /// <param name="dataTable">Listing的資料</param>
        /// <returns></returns>
        public DataTable BindGridViewList(DataTable dataTable){
            // Only a null table is rejected, and the exception type is the same one the drop-down
            // helpers use; any other table passes through unchanged.
            if (dataTable == null)
                throw new BindDropDownListException("DataTable is null!");
            return dataTable;
        }
        /// <summary>
        /// 3-Layered DataGrid的資料繫結
        /// </summary>
        /// <param name="dataTable">Listing的資料</param>
        /// <returns></returns>
        public DataTable BindGridViewList(string sessionID, DataTable dataTable)
        {
            // The session id is not used.
            return BindGridViewList(dataTable);
        }
        /// <summary>
        /// 3-Layered DataGrid的資料繫結
        /// </summary>
        /// <param name="dataTable">存放DataGrid資料的DataTable</param>
        /// <returns></returns>
        public DataTable BindFormViewInput(DataTable dataTable)
        {
            if (dataTable == null)
                throw new BindDropDownListException("DataTable is null!");

            // A table that has rows is returned as is. Only an empty table gets one blank row, so
            // the form view has a record to render.
            if (dataTable.Rows.Count > 0)
                return dataTable;

            DataRow dr = dataTable.NewRow();
            dataTable.Rows.InsertAt(dr, 0);
            return dataTable;
        }
        /// <summary>
        /// 3-Layered DataGrid的資料繫結
        /// </summary>
        /// <param name="dataTable">存放DataGrid資料的DataTable</param>
        /// <returns></returns>
        public DataTable BindFormViewInput(string sessionID, DataTable dataTable)
        {
            return BindFormViewInput(dataTable);
        }
        /// <summary>
        /// 將Data Source內的資料清掉
        /// </summary>
        /// <param name="sessionID">識別用值(目前為 session id)，用來指定 session</param>
        public void ClearDataToUi(string sessionID)
        {
            dictUiCoordinator[sessionID].ClearUiData();
        }
        /// <summary>
        /// 訊息彈出框
        /// </summary>
        /// <param name="message">訊息內容</param>
        public void ShowMessage(string message)
        {
            // Only one alert per page request is possible: once the key "ShowMessage" is
            // registered, later messages are dropped, and a null or empty message registers
            // nothing. The page comes from the session entry a constructor stored.
            if (!dictBasedPage[inSessionID].ClientScript.IsStartupScriptRegistered("ShowMessage"))
            {
                if (message != null && !message.Equals(""))
                {
                    // JavaScriptStringEncode escapes quotes, backslashes and control characters,
                    // so the text stays inside the single-quoted alert literal.
                    String cstext = "alert('" + HttpUtility.JavaScriptStringEncode(message) + "');";
                    dictBasedPage[inSessionID].ClientScript.RegisterStartupScript(dictBasedPage[inSessionID].GetType(), "ShowMessage", cstext, true);
                }
            }
        }
        /// <summary>
        /// 訊息彈出框
        /// </summary>
        /// <param name="basedPage">指定撰寫Client Script的頁面</param>
        /// <param name="message">訊息內容</param>
        public static void ShowMessage(Page basedPage, string message)
        {
            // The static form is for callers that have only a page. It uses the same key and the
            // page's type as the instance form, so between the two forms a page still gets at most
            // one alert.
            if (!basedPage.ClientScript.IsStartupScriptRegistered("ShowMessage"))
            {
                if (message != null && !message.Equals(""))
                {
                    String cstext = "alert('" + HttpUtility.JavaScriptStringEncode(message) + "');";
                    basedPage.ClientScript.RegisterStartupScript(basedPage.GetType(), "ShowMessage", cstext, true);
                }
            }
        }
        #endregion

        /// <summary>
        /// 清除 Global 內的 Session物件
        /// 此函式的存在，目的是因為考慮 WebAudiBase 是 Session Base 的
        /// </summary>
        /// <param name="sessionID">Session id</param>
        public static void ClearResourceBySessionID(string sessionID)
        {
            // Takes the lock the constructors use, then removes the session's entry from each of
            // the eight dictionaries.
            lock (dictLock)
            {
                object o = dictTableName[sessionID];
                if (o != null)
                    o = null;
                dictTableName.Remove(sessionID);

                o = dictBasedDataObject[sessionID];
                if (o != null)
                    o = null;
                dictBasedDataObject.Remove(sessionID);

                o = dictUiCoordinator[sessionID];
                if (o != null)
                    o = null;
                dictUiCoordinator.Remove(sessionID);

                o = dictFormView[sessionID];
                if (o != null)
                    o = null;
                dictFormView.Remove(sessionID);

                o = dictGridViewQuerySql[sessionID];
                if (o != null)
                    o = null;
                dictGridViewQuerySql.Remove(sessionID);

                o = dictDataChecker[sessionID];
                if (o != null)
                    o = null;
                dictDataChecker.Remove(sessionID);

                o = dictBasedPage[sessionID];
                if (o != null)
                    o = null;
                dictBasedPage.Remove(sessionID);

                o = dictIsUsingListQuerySql[sessionID];
                if (o != null)
                    o = null;
                dictIsUsingListQuerySql.Remove(sessionID);
            }
        }
        #region 成員：欄位

        /// <summary>
        /// 存取 Form ID
        /// </summary>
        private string formID = "form1";
        /// <summary>
        /// 存取  資料庫資料表名稱(Dictionary)
        /// </summary>
        static Dictionary<string, string> dictTableName = new Dictionary<string, string>();
        /// <summary>
        /// 同步寫入各 Dictionary 用的物件
        /// </summary>
        private static readonly object dictLock = new object();
        /// <summary>
        /// 存取  SchemaDataObject(Dictionary)
        /// </summary>
        static Dictionary<string, SchemaDataObject> dictBasedDataObject = new Dictionary<string, SchemaDataObject>();
        /// <summary>
        /// 存取  WebBasedUiCoordinator(Dictionary)
        /// </summary>
        static Dictionary<string, WebBasedUiCoordinator> dictUiCoordinator = new Dictionary<string, WebBasedUiCoordinator>();
        /// <summary>
        /// 存取  FormView(Dictionary)
        /// </summary>
        static Dictionary<string, CompositeDataBoundControl> dictFormView = new Dictionary<string, CompositeDataBoundControl>();
        /// <summary>
        /// 存取  GridView的檢索SQL(Dictionary)
        /// </summary>
        static Dictionary<string, string> dictGridViewQuerySql = new Dictionary<string, string>();
        /// <summary>
        /// 存取  WebBasedEnhancedDataChecker(Dictionary)
        /// </summary>
        static Dictionary<string, WebBasedEnhancedDataChecker> dictDataChecker = new Dictionary<string, WebBasedEnhancedDataChecker>();
        /// <summary>
        /// 存取  Page 物件(Dictionary)
        /// </summary>
        static Dictionary<string, Page> dictBasedPage = new Dictionary<string, Page>();
        /// <summary>
        /// 存取  是否使用GridView檢索SQL(Dictionary)
        /// </summary>
        static Dictionary<string, bool> dictIsUsingListQuerySql = new Dictionary<string, bool>();
        /// <summary>
        /// ResourceManager
        /// </summary>
        private static ResourceManager rm;
        /// <summary>
        /// 指定特定 Session 使用(暫時)
        /// </summary>
        private string inSessionID = null;
        /// <summary>
        /// 系統操作資料
        /// </summary>
        private IDataObject sdo = new SimpleDataObject();
        #endregion

        #region 成員：建構式
        /// <summary>
        /// Empty Constructor
        /// </summary>
        public WebAudiBase()
        {
        }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="newDatabaseTableName">資料庫資料表名稱</param>
        /// <param name="newFormView">資料錄入的 FormView</param>
        /// <param name="newBasedPage">所在頁面</param>
        public WebAudiBase(string newDatabaseTableName, CompositeDataBoundControl newFormView, Page newBasedPage)
        {
            // Each constructor binds this instance to the page's session id, which later member
            // calls use to read the dictionaries. It also takes the form's UniqueID in place of
            // the default "form1".
            formID = newBasedPage.Form.UniqueID;
            string sessionID = newBasedPage.Session.SessionID;
            inSessionID = sessionID;
            lock (dictLock)
            {
                // Resets the list-SQL state for the session. For example, if page A stored list
                // SQL and page B in the same session uses this constructor, page B's Query builds
                // its SQL through the coordinator.
                if (dictIsUsingListQuerySql.ContainsKey(sessionID))
                    dictIsUsingListQuerySql[sessionID] = false;
                else
                    dictIsUsingListQuerySql.Add(sessionID, false);
                if (dictGridViewQuerySql.ContainsKey(sessionID))
                    dictGridViewQuerySql[sessionID] = null;
                else
                    dictGridViewQuerySql.Add(sessionID, null);
            }
            // Initial checks the page and builds the session's objects. It takes the same lock
            // again for its own writes.
            Initial(newDatabaseTableName, newFormView, newBasedPage);
        }
        /// <summary>
        /// Constructor (不指定資料表)
        /// </summary>
        /// <param name="newFormView">資料錄入的 FormView</param>
        /// <param name="newBasedPage">所在頁面</param>
        public WebAudiBase(CompositeDataBoundControl newFormView, Page newBasedPage)
        {
            // Records only the view, the page and the list state. No table name is stored and
            // Initial is not called, so the session keeps any data object, coordinator and checker
            // an earlier constructor created for it, and DataObject can replace the data object.
            formID = newBasedPage.Form.UniqueID;
            string sessionID = newBasedPage.Session.SessionID;
            inSessionID = sessionID;
            lock (dictLock)
            {
                if (dictFormView.ContainsKey(sessionID))
                    dictFormView[sessionID] = newFormView;
                else
                    dictFormView.Add(sessionID, newFormView);
                if (dictBasedPage.ContainsKey(sessionID))
                    dictBasedPage[sessionID] = newBasedPage;
                else
                    dictBasedPage.Add(sessionID, newBasedPage);
                if (dictIsUsingListQuerySql.ContainsKey(sessionID))
                    dictIsUsingListQuerySql[sessionID] = false;
                else
                    dictIsUsingListQuerySql.Add(sessionID, false);
                if (dictGridViewQuerySql.ContainsKey(sessionID))
                    dictGridViewQuerySql[sessionID] = null;
                else
                    dictGridViewQuerySql.Add(sessionID, null);
            }
        }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="newDatabaseTableName">資料庫資料表名稱</param>
        /// <param name="newFormView">資料錄入的 FormView</param>
        /// <param name="newBasedPage">所在頁面</param>
        /// <param name="newIsUseListQuerySql">是否使用GridView檢索SQL</param>
        public WebAudiBase(string newDatabaseTableName, CompositeDataBoundControl newFormView, Page newBasedPage, bool newIsUseListQuerySql)
        {
            // With true, Query(sessionID) throws until ListQuerySql is assigned, because the list
            // SQL is reset to null here.
            formID = newBasedPage.Form.UniqueID;
            string sessionID = newBasedPage.Session.SessionID;
            inSessionID = sessionID;
            lock (dictLock)
            {
                if (dictIsUsingListQuerySql.ContainsKey(sessionID))
                    dictIsUsingListQuerySql[sessionID] = newIsUseListQuerySql;
                else
                    dictIsUsingListQuerySql.Add(sessionID, newIsUseListQuerySql);
                if (dictGridViewQuerySql.ContainsKey(sessionID))
                    dictGridViewQuerySql[sessionID] = null;
                else
                    dictGridViewQuerySql.Add(sessionID, null);
            }
            Initial(newDatabaseTableName, newFormView, newBasedPage);
        }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="newDatabaseTableName">資料庫資料表名稱</param>
        /// <param name="newFormView">資料錄入的 FormView</param>
        /// <param name="newBasedPage">所在頁面</param>
        /// <param name="newListQuerySql">GridView的檢索SQL</param>
        public WebAudiBase(string newDatabaseTableName, CompositeDataBoundControl newFormView, Page newBasedPage, string newListQuerySql)
        {
            // Turns the list-SQL flag on and stores the SQL. A null or empty SQL leaves the flag
            // on with nothing to run, so Query(sessionID) throws until ListQuerySql is set.
            formID = newBasedPage.Form.UniqueID;
            string sessionID = newBasedPage.Session.SessionID;
            inSessionID = sessionID;
            lock (dictLock)
            {
                if (dictIsUsingListQuerySql.ContainsKey(sessionID))
                    dictIsUsingListQuerySql[sessionID] = true;
                else
                    dictIsUsingListQuerySql.Add(sessionID, true);
                if (dictGridViewQuerySql.ContainsKey(sessionID))
                    dictGridViewQuerySql[sessionID] = newListQuerySql;
                else
                    dictGridViewQuerySql.Add(sessionID, newListQuerySql);
            }
            Initial(newDatabaseTableName, newFormView, newBasedPage);
        }
        #endregion

        #region 成員：屬性

        /// <summary>
        /// 存取檢索資料的SQL
        /// </summary>
        public string ListQuerySql
        {
            get
            {
                if (inSessionID == null || inSessionID.Equals(""))
                    throw new WebAudiBaseException("SessionID not set!");
                // Returns the list SQL of the session this instance was built for.
                return dictGridViewQuerySql[inSessionID];
            }
            set
            {
                if (inSessionID == null || inSessionID.Equals(""))
                    throw new WebAudiBaseException("SessionID not set!");
                // Writes take the shared lock. Setting a value makes both Query(sessionID) and
                // QueryByKeys use it.
                lock (dictLock)
                    dictGridViewQuerySql[inSessionID] = value;
            }
        }
        /// <summary>
        /// 存取資料物件
        /// </summary>
        public SchemaDataObject DataObject
        {
            get
            {
                if (inSessionID == null || inSessionID.Equals(""))
                    throw new WebAudiBaseException("SessionID not set!");
                // Returns the data object that Query, QueryByKeys and CreateEmptyDataTable use for
                // this session.
                return dictBasedDataObject[inSessionID];
            }
            set
            {
                if (inSessionID == null || inSessionID.Equals(""))
                    throw new WebAudiBaseException("SessionID not set!");
                // Only the dictionary entry is replaced; the checker built by InitDataObject keeps
                // the object it was given.
                lock (dictLock)
                    dictBasedDataObject[inSessionID] = value;
            }
        }
        /// <summary>
        /// 取得或設定畫面之 Form，Default 為 form1。
        /// </summary>
        public string WebFormID
        {
            get
            {
                return formID;
            }
            set
            {
                formID = value;
            }
        }
        /// <summary>
        /// 存取訊息資源檔
        /// </summary>
        public static ResourceManager ResourceManager
        {
            get
            {
                // One manager is shared by all sessions. InitDataObject passes it to each new
                // checker, so it has to be set before a constructor runs to affect the messages;
                // when it is null the checker uses its built-in texts.
                return rm;
            }
            set
            {
                rm = value;
            }
        }
        #endregion

        #region 成員：方法
        /// <summary>
        /// 初始化：檢查頁面、設定資料來源參數並建立 Session 物件
        /// </summary>
        /// <param name="newDatabaseTableName">資料庫資料表名稱</param>
        /// <param name="newFormView">資料錄入的 FormView</param>
        /// <param name="newBasedPage">所在頁面</param>
        private void Initial(string newDatabaseTableName, CompositeDataBoundControl newFormView, Page newBasedPage)
        {
            string sessionID = newBasedPage.Session.SessionID;
            // The page must derive from BaseForm and expose both DataInputView and DataListView,
            // whose data source IDs are read below.
            if (!(newBasedPage is BaseForm))
                throw new WebAudiBaseException("BasedPage must inherit BaseDataForm!");

            BaseForm basedForm = (BaseForm)newBasedPage;
            if (basedForm.DataInputView == null)
                throw new WebAudiBaseException("DataInputView property cannot be null!");
            if (basedForm.DataListView == null)
                throw new WebAudiBaseException("DataListView property cannot be null!");

            string inputDataSourceID = basedForm.DataInputView.DataSourceID;
            // One Parameter object is shared by both data sources. Only on the first request, not
            // a postback, is it put at index 0 of each ObjectDataSource's SelectParameters, so the
            // select method gets the session id as its first argument.
            Parameter sessionParameter = new Parameter();
            if (inputDataSourceID != null && !inputDataSourceID.Equals("") && !newBasedPage.IsPostBack)
            {
                // Page.FindControl searches only the page's own naming container, so a data source
                // inside a nested container is found by the recursive search.
                Control ctl = FindControlRecursively(newBasedPage, inputDataSourceID);
                if (ctl != null && ctl is ObjectDataSource)
                {
                    ObjectDataSource ods = (ObjectDataSource)ctl;
                    if (ods.SelectParameters.IndexOf(sessionParameter) < 0)
                        ods.SelectParameters.Insert(0, sessionParameter);
                }
            }

            string listDataSourceID = basedForm.DataListView.DataSourceID;
            if (listDataSourceID != null && !listDataSourceID.Equals("") && !newBasedPage.IsPostBack)
            {
                Control ctl = FindControlRecursively(newBasedPage, listDataSourceID);
                if (ctl != null && ctl is ObjectDataSource)
                {
                    ObjectDataSource ods = (ObjectDataSource)ctl;
                    if (ods.SelectParameters.IndexOf(sessionParameter) < 0)
                        ods.SelectParameters.Insert(0, sessionParameter);
                }
            }
            // Set once it is in the collections: Mono's view state keeps only what a parameter gets after that.
            sessionParameter.Name = "sessionID"; sessionParameter.Type = TypeCode.Object; sessionParameter.DefaultValue = sessionID;

            // Writes the table name, view and page for the session. InitDataObject reads those
            // three entries, so it must run after them, and it runs inside the same lock because
            // it writes three more dictionaries.
            lock (dictLock)
            {
                if (dictTableName.ContainsKey(sessionID))
                    dictTableName[sessionID] = newDatabaseTableName;
                else
                    dictTableName.Add(sessionID, newDatabaseTableName);
                if (dictFormView.ContainsKey(sessionID))
                    dictFormView[sessionID] = newFormView;
                else
                    dictFormView.Add(sessionID, newFormView);
                if (dictBasedPage.ContainsKey(sessionID))
                    dictBasedPage[sessionID] = newBasedPage;
                else
                    dictBasedPage.Add(sessionID, newBasedPage);

                InitDataObject(sessionID);
            }
            // Runs after the lock is released. CheckData registers the page's client-side check
            // script, and its return value is not used.
            dictDataChecker[sessionID].CheckData();
        }
        /// <summary>
        /// 遞迴尋找控制項
        /// </summary>
        /// <param name="parentControl">起始控制項</param>
        /// <param name="controlName">控制項 ID</param>
        /// <returns>找到的控制項，找不到為 null</returns>
        private Control FindControlRecursively(Control parentControl, string controlName)
        {
            // Searches depth first: it tries FindControl at each level, then each child in order,
            // returning the first match or null after visiting the whole tree.
            Control found = parentControl.FindControl(controlName);
            if (found != null)
                return found;

            foreach (Control child in parentControl.Controls)
            {
                Control result = FindControlRecursively(child, controlName);
                if (result != null)
                    return result;
            }
            return null;
        }
        /// <summary>
        /// 建立指定 Session 的資料物件、UiCoordinator 與 DataChecker
        /// </summary>
        /// <param name="sessionID">Session id</param>
        private void InitDataObject(string sessionID)
        {
            // All three objects are built new on every call, in order: data object, then the
            // coordinator on that data object and the form view, then the checker.
            if (dictBasedDataObject.ContainsKey(sessionID))
                dictBasedDataObject[sessionID] = new SchemaDataObject(dictTableName[sessionID]);
            else
                dictBasedDataObject.Add(sessionID, new SchemaDataObject(dictTableName[sessionID]));

            if (dictUiCoordinator.ContainsKey(sessionID))
                dictUiCoordinator[sessionID] = new WebBasedUiCoordinator(dictBasedDataObject[sessionID], dictFormView[sessionID]);
            else
                dictUiCoordinator.Add(sessionID, new WebBasedUiCoordinator(dictBasedDataObject[sessionID], dictFormView[sessionID]));

            // formID is this instance's value, set from the page's form by the constructor, so the
            // generated script addresses that form.
            if (dictDataChecker.ContainsKey(sessionID))
                dictDataChecker[sessionID] = new WebBasedEnhancedDataChecker(dictBasedPage[sessionID], dictFormView[sessionID], formID, (ISchemaSupportable)dictBasedDataObject[sessionID], rm);
            else
                dictDataChecker.Add(sessionID, new WebBasedEnhancedDataChecker(dictBasedPage[sessionID], dictFormView[sessionID], formID, (ISchemaSupportable)dictBasedDataObject[sessionID], rm));
        }
        /// <summary>
        /// 建立只含一筆空白資料的 DataTable
        /// </summary>
        /// <param name="sessionID">Session id</param>
        /// <returns>空白資料表</returns>
        private DataTable CreateEmptyDataTable(string sessionID)
        {
            DataTable dt = new DataTable();
            // The list SQL supplies the columns only when the list-SQL flag is on and the SQL is
            // non-empty; otherwise the session table's schema is used.
            if (dictIsUsingListQuerySql[sessionID] && dictGridViewQuerySql[sessionID] != null && !dictGridViewQuerySql[sessionID].Equals(""))
            {
                // The condition of the outer "where" is dropped, and a condition that always holds
                // is put before any outer group, having or order clause. Example: "SELECT a, b FROM
                // t WHERE x = 1" becomes "select a, b from t  where 1 <> 2 ". Only the columns of
                // the result are used, never its rows.
                string sql = dictGridViewQuerySql[sessionID].ToLower();
                // The searches for the other clauses start at the top-level "from". If no
                // top-level "from" is found, the start is -1 and the whole text is searched.
                int fromIndex = FindTopLevelWord(sql, "from", 0);
                int whereIndex = FindTopLevelWord(sql, "where", fromIndex);
                int tailIndex = -1;
                // Whichever of group, having or order comes first at top level marks the start of
                // the tail. For example, in "select a, count(*) from t where x=1 group by a" the
                // tail is " group by a", and the SQL run is "select a, count(*) from t  where 1 <>
                // 2  group by a".
                foreach (string word in new string[] { "group", "having", "order" })
                {
                    int index = FindTopLevelWord(sql, word, fromIndex);
                    if (index >= 0 && (tailIndex < 0 || index < tailIndex))
                        tailIndex = index;
                }
                // With no such clause the tail is empty.
                string tail = tailIndex >= 0 ? " " + sql.Substring(tailIndex) : "";
                // A negative value means the clause was not found outside parentheses after the
                // "from", so the text is kept whole before the condition is appended.
                if (whereIndex >= 0 && (tailIndex < 0 || whereIndex < tailIndex))
                    sql = sql.Substring(0, whereIndex);
                else if (tailIndex >= 0)
                    sql = sql.Substring(0, tailIndex);

                // Only the result's column names and types are copied below; its rows are ignored.
                DataTable schemaTable = dictBasedDataObject[sessionID].GetDataTableBySql(sql + " where 1 <> 2 " + tail);
                foreach (DataColumn col in schemaTable.Columns)
                {
                    DataColumn newCol = new DataColumn(col.ColumnName, col.DataType);
                    // Bool columns default to false and the others keep the source default, so the
                    // blank row shows false checkboxes rather than DBNull.
                    if (col.DataType == typeof(bool))
                        newCol.DefaultValue = false;
                    else
                        newCol.DefaultValue = col.DefaultValue;
                    dt.Columns.Add(newCol);
                }
            }
            else
            {
                // Without list SQL, the columns come from the session data object's schema table.
                foreach (DataColumn col in dictBasedDataObject[sessionID].GetSchemaTable().Columns)
                {
                    DataColumn newCol = new DataColumn(col.ColumnName, col.DataType);
                    if (col.DataType == typeof(bool))
                        newCol.DefaultValue = false;
                    else
                        newCol.DefaultValue = col.DefaultValue;
                    dt.Columns.Add(newCol);
                }
            }
            // The table always has exactly one row, filled with the column defaults.
            DataRow dr = dt.NewRow();
            dt.Rows.Add(dr);
            return dt;
        }
        /// <summary>
        /// 尋找不在括號內的關鍵字位置，找不到為 -1
        /// </summary>
        private static int FindTopLevelWord(string sql, string word, int start)
        {
            // Parenthesis depth is tracked from index 0 even when start is larger, so the depth at
            // start is correct. A match must be at depth 0, at or after start, and bounded by
            // characters other than letters, digits or underscore. For example, "fromdate" is
            // skipped, and in "select (select x from u) from t" the outer "from" is returned.
            int depth = 0;
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '(')
                    depth++;
                else if (c == ')')
                    depth--;
                else if (depth == 0 && i >= start && i + word.Length <= sql.Length
                    && string.CompareOrdinal(sql, i, word, 0, word.Length) == 0
                    && (i == 0 || !(char.IsLetterOrDigit(sql[i - 1]) || sql[i - 1] == '_'))
                    && (i + word.Length == sql.Length || !(char.IsLetterOrDigit(sql[i + word.Length]) || sql[i + word.Length] == '_')))
                    return i;
            }
            return -1;
        }
        /// <summary>
        /// 依 key 值查詢，無 key 值時回傳空白資料表
        /// </summary>
        /// <param name="sessionID">Session id</param>
        /// <param name="keys">key 值</param>
        /// <returns>讀取的結果</returns>
        private DataTable QueryByKeys(string sessionID, object[] keys)
        {
            // A null or empty array, or a null first key, gives the one-row blank table; only the
            // first key is checked.
            if (keys == null || keys.Length == 0 || keys[0] == null)
                return CreateEmptyDataTable(sessionID);

            // With stored list SQL, the coordinator gets it as the base query for the keys;
            // otherwise it builds the keyed query itself.
            if (dictGridViewQuerySql[sessionID] == null || dictGridViewQuerySql[sessionID].Equals(""))
                dictUiCoordinator[sessionID].Query(false, keys);
            else
                dictUiCoordinator[sessionID].Query(false, keys, dictGridViewQuerySql[sessionID]);

            // As in Query(sessionID), the coordinator's recorded SQL is executed through the
            // session data object.
            string sql = dictUiCoordinator[sessionID].ExecutedSql;
            DataTable dt = dictBasedDataObject[sessionID].GetDataTableBySql(sql);
            return dt;
        }
        #endregion
    }

    /// <summary>
    /// BindDropDownList 的例外
    /// </summary>
    public class BindDropDownListException : System.ApplicationException
    {
        /// <summary>
        /// Thrown by all the Bind helpers for null input, including BindGridViewList and
        /// BindFormViewInput, not only by the drop-down ones.
        /// </summary>
        public BindDropDownListException(string message) : base(message)
        {
        }
    }
    /// <summary>
    /// WebAudiBaseException 的摘要描述。
    /// </summary>
    public class WebAudiBaseException : System.ApplicationException
    {
        public WebAudiBaseException() { }
        public WebAudiBaseException(string message) : base(message)
        { }
    }
}
