/*
 * Contract for record maintenance: queries by up to three keys, optionally per session ID, query
 * conditions from all or listed controls, saves by AudiOperation, and tables prepared for list,
 * grid and form-view binding.
 */
using System.Data;
using Core.DataObject.BasedWebForm;

namespace Core.DataObject.DataSourceSupport
{
    /// <summary>
    /// Windows窗体，数据新增、编辑、删除接口类
    /// </summary>
    public interface IAudiBase
    {
        DataTable Query();
        DataTable Query(object key1);
        DataTable Query(object key1, object key2);
        DataTable Query(object key1, object key2, object key3);

        /// <summary>
        /// A lone string argument picks this overload over Query(object), since string is the more
        /// specific type, so a string key must be cast to object; the same holds for the longer
        /// overloads whose first argument is a string.
        /// </summary>
        DataTable Query(string sessionID);
        DataTable Query(string sessionID, object key1);
        DataTable Query(string sessionID, object key1, object key2);
        DataTable Query(string sessionID, object key1, object key2, object key3);

        string GetQueryCondition();
        string GetQueryCondition(string[] controlIDs);

        string SaveData(string sessionID, AudiOperation newCommand);

        /// <summary>
        /// 未分页
        /// </summary>
        DataTable BindDropDownList(string sql);
        
        /// <summary>
        /// 未分页
        /// </summary>
        DataTable BindDropDownList(DataTable dataTable);
        

        DataTable BindGridViewList(DataTable dataTable);
        DataTable BindGridViewList(string sessionID, DataTable dataTable);

        DataTable BindFormViewInput(string sessionID, DataTable dataTable);
        DataTable BindFormViewInput(DataTable dataTable);

        void ClearDataToUi(string sessionID);
    }
}
