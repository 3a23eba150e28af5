/*
 * Windows-form counterpart of the DataSourceSupport interface of the same name, adding
 * DisplayDataToUI to show one row; importing both namespaces makes the bare name ambiguous.
 */
using System.Data;

namespace Core.DataObject.UiCoordinator
{
    /// <summary>
    /// Windows窗体，数据新增、编辑、删除接口类
    /// </summary>
    public interface IUiCoordinator
    {
        /// <summary>
        /// 显示数据
        /// </summary>
        void DisplayDataToUI(DataRow newDataRow);
        void ClearUiData();

        void Insert(bool isExecuteNow);
        void Update(bool isExecuteNow);
        void Delete(bool isExecuteNow);
        void Query(bool isExecuteNow);
        string ExecutedSql { get; }
        DataTable QueryDataTable { get; }
    }
}
