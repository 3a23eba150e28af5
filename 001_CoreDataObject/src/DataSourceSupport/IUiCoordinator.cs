/*
 * Web-form contract for clearing inputs and running insert, update, delete or query, each with an
 * isExecuteNow flag, exposing the executed SQL and queried rows.
 */
using System.Data;
using Core.DataObject.BasedWebForm;

namespace Core.DataObject.DataSourceSupport
{
    /// <summary>
    /// Web窗体，数据新增、编辑、删除接口类
    /// </summary>
    public interface IUiCoordinator
    {
        void ClearUiData();

        void Insert(bool isExecuteNow);
        void Update(bool isExecuteNow);
        void Delete(bool isExecuteNow);
        void Query(bool isExecuteNow);

        string ExecutedSql { get; }
        DataTable QueryDataTable { get; }
    }
}
