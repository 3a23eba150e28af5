using System.Data;

namespace velvaNex.DataObject.UiCoordinator
{
    /// <summary>
    /// UI界面协调器
    /// </summary>
    public interface IUiCoordinator
    {
       /// <summary>
       ///  设置数据到界面，应用于步骤界面跳转过程中的Query() 动作(主要用于已存在的数据，如修改数据)。
       /// </summary>
       /// <param name="newDataRow">指定的数据行</param>
        void DisplayDataToUI(DataRow newDataRow);

        /// <summary>
        /// 清除界面数据
        /// </summary>
        void ClearUiData();

        /// <summary>
        /// 界面新增流程
        /// </summary>
        /// <param name="isExecuteNow">立即执行
        /// true:立即执行
        /// flase:批量执行，需要外部进行保存操作执行．
        /// </param>        
        void Insert(bool isExecuteNow);

        /// <summary>
        /// 界面更新流程
        /// </summary>
        /// <param name="isExecuteNow">立即执行
        /// true:立即执行
        /// flase:批量执行，需要外部进行保存操作执行．
        /// </param>
        void Update(bool isExecuteNow);

        /// <summary>
        /// 界面删除流程
        /// </summary>
        /// <param name="isExecuteNow">立即执行
        /// true:立即执行
        /// flase:批量执行，需要外部进行保存操作执行．
        /// </param>
        void Delete(bool isExecuteNow);

        /// <summary>
        /// 界面查询流程
        /// </summary>
        /// <param name="isExecuteNow">立即执行
        /// true:立即执行
        /// flase:批量执行，需要外部进行保存操作执行．
        /// </param>
        void Query(bool isExecuteNow);
        /// <summary>
        /// 执行过的SQL语句
        /// </summary>
        string ExecutedSql { get; }
        /// <summary>
        /// 查询的结果
        /// </summary>
        DataTable QueryDataTable { get; }
    }
}
