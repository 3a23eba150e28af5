using System.Data;

namespace velvaNex.DataObject.DataSourceSupport
{
    /// <summary>
    /// 審計接口基
    /// </summary>
    public interface IAudiBase
    {
        /// <summary>
        /// 查詢對應的數據
        /// </summary>
        DataTable Query();

        /// <summary>
        /// 查詢對應的數據
        /// </summary>
        /// <param name="key1">keyConditions[0]</param>
        /// <returns>DataTable</returns>
        DataTable Query(object key1);
        /// <summary>
        /// 查詢對應的數據
        /// </summary>
        /// <param name="key1">keyConditions[0]</param>
        /// <param name="key2">keyConditions[1]</param>
        /// <returns>DataTable</returns>
        DataTable Query(object key1, object key2);
        /// <summary>
        /// 查詢對應的數據
        /// </summary>
        /// <param name="key1">keyConditions[0]</param>
        /// <param name="key2">keyConditions[1]</param>
        /// <param name="key3">keyConditions[2]</param>
        /// <returns>DataTable</returns>
        DataTable Query(object key1, object key2, object key3);

        /// <summary>
        /// 查詢Session中的數據或創建新的內存表
        /// </summary>
        /// <param name="sessionID">Session ID</param>
        /// <returns>DataTable</returns>
        DataTable Query(string sessionID);

        /// <summary>
        /// 查詢Session中的數據或創建新的內存表
        /// </summary>
        /// <param name="sessionID">Session ID</param>
        /// <param name="key1">keyConditions[0]</param>
        /// <returns>DataTable</returns>
        DataTable Query(string sessionID, object key1);

        /// <summary>
        /// 查詢Session中的數據或創建新的內存表
        /// </summary>
        /// <param name="sessionID">Session ID</param>
        /// <param name="key1">keyConditions[0]</param>
        /// <param name="key2">keyConditions[1]</param>
        /// <returns>DataTable</returns>
        DataTable Query(string sessionID, object key1, object key2);

        /// <summary>
        /// 查詢Session中的數據或創建新的內存表
        /// </summary>
        /// <param name="sessionID">Session ID</param>
        /// <param name="key1">keyConditions[0]</param>
        /// <param name="key2">keyConditions[1]</param>
        /// <param name="key3">keyConditions[2]</param>
        /// <returns>DataTable</returns>
        DataTable Query(string sessionID, object key1, object key2, object key3);

        /// <summary>
        /// 獲取查詢條件的SQL語句
        /// </summary>
        /// <returns>
        /// 查詢條件的SQL語句，輸入的值為單引號內輸入半角的單引號自動改為兩個半角單引號
        /// </returns>
        string GetQueryCondition();

        /// <summary>
        /// 獲取查詢條件的SQL語句
        /// </summary>
        /// <param name="controlIDs">查詢條件的控件列表，示：strUserNo等．如為空時全部獲得</param>
        /// <returns>
        /// 查詢條件的SQL語句，輸入的值為單引號內輸入半角的單引號自動改為兩個半角單引號
        /// </returns>
        string GetQueryCondition(string[] controlIDs);

        /// <summary>
        /// Save資料到數據庫
        /// </summary>
        /// <param name="sessionID">Session ID</param>
        /// <param name="newCommand">命令</param>
        /// <returns>
        /// 執行的SQL語句
        /// </returns>
        string SaveData(string sessionID, velvaNex.DataObject.BasedWebForm.AudiOperation newCommand);

        /// <summary>
        /// 綁定DropDownList列表數據
        /// </summary>
        /// <param name="sql">Sql語句</param>
        /// <returns>DataTable</returns>
        DataTable BindDropDownList(string sql);

        /// <summary>
        /// 綁定DropDownList列表數據
        /// </summary>
        /// <param name="dataTable">DropDownList列表數據</param>
        /// <returns>DataTable</returns>
        DataTable BindDropDownList(DataTable dataTable);

        /// <summary>
        /// 綁定GridView列表數據
        /// 不保存InMemory Table(如需，使用BindGridViewList(sessionID string, dataTable DataTable))的方式
        /// </summary>        
        /// <param name="dataTable">GridView列表數據</param>
        /// <returns>DataTable</returns>
        DataTable BindGridViewList(DataTable dataTable);

        /// <summary>
        /// 綁定GridView列表數據
        /// </summary>        
        /// <param name="sessionID">Session ID</param>
        /// <param name="dataTable">GridView列表數據</param>
        /// <returns>DataTable</returns>
        DataTable BindGridViewList(string sessionID,DataTable dataTable);

        /// <summary>
        /// 绑定FormView控件的输入项。(如 TextBox, RadioButton,CheckBox, DropDownList)
        /// 不保存InMemory Table
        /// </summary>
        /// <param name="sessionID">Session ID</param>
        /// <param name="dataTable">数据表</param>
        /// <returns>DataTable</returns>
        DataTable BindFormViewInput(string sessionID, DataTable dataTable);

        /// <summary>
        /// 绑定FormView控件的输入项。(如 TextBox, RadioButton,CheckBox, DropDownList)
        /// </summary>
        /// <param name="dataTable">数据表</param>
        /// <returns>DataTable</returns>
        DataTable BindFormViewInput(DataTable dataTable);
        /// <summary>
        /// 清除對象已經保存的Session中的數據。
        /// </summary>
        /// <param name="sessionID">Session ID</param>
        void ClearDataToUi(string sessionID);
    }

    /// <summary>
    /// 系統界面對應的工作流程控制器。
    /// 1.綁定多個界面審計對象
    /// 2.執行不同的流程。范例：
    ///   <example>
    ///   A.增、删、改（提交数据）：界面進來的數據(包含New\Edite標誌),經過界面審計,形成一個DataTable(含New\Edite標誌),然後提交到數據庫．
    ///   B.增、删、改（列表）：從界面獲得查詢信息,形成一個DataTable,然後提交到審計類,審計類返回查詢DataTable,然後數據綁定．
    ///   </example>
    /// </summary>
    public interface IUiCoordinator
    {
        /// <summary>
        /// 清除界面數據
        /// </summary>
        void ClearUiData();

        /// <summary>
        /// 界面新增流程
        /// </summary>
        /// <param name="isExecuteNow">立即執行
        /// true:立即執行
        /// flase:批量執行，需要外部進行保存操作執行．
        /// </param>        
        void Insert(bool isExecuteNow);

        /// <summary>
        /// 界面更新流程
        /// </summary>
        /// <param name="isExecuteNow">立即執行
        /// true:立即執行
        /// flase:批量執行，需要外部進行保存操作執行．
        /// </param>
        void Update(bool isExecuteNow);

        /// <summary>
        /// 界面删除流程
        /// </summary>
        /// <param name="isExecuteNow">立即執行
        /// true:立即執行
        /// flase:批量執行，需要外部進行保存操作執行．
        /// </param>
        void Delete(bool isExecuteNow);

        /// <summary>
        /// 界面查询流程
        /// </summary>
        /// <param name="isExecuteNow">isExecuteNow</param>
        void Query(bool isExecuteNow);
        /// <summary>
        /// 执行过的SQL语句
        /// </summary>
        string ExecutedSql { get;}
        /// <summary>
        /// 查询的结果
        /// </summary>
        DataTable QueryDataTable { get; }
    }
}
