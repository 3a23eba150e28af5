using System.Data;
using velvaNex.DataObject;
using System.Web.UI.WebControls;

namespace velvaNex.DataObject.BasedWebForm
{
    /// <summary>
    /// 页面审计操作
    /// </summary>
    public enum AudiOperation
    {
        /// <summary>
        /// 新增记录
        /// </summary>
        New,
        /// <summary>
        /// 更新记录
        /// </summary>
        Update,
        /// <summary>
        /// 删除记录
        /// </summary>
        Delete
    }

    /// <summary>
    /// Web页面数据网格审计(Grid)。
    /// </summary>
    public interface IWebDataGridAudi
    {
        /// <summary>
        /// 查询指定的SQL语句。
        /// </summary>
        /// <param name="newSql">Sql语句</param>
        void QueryData(string newSql);

        /// <summary>
        /// 查询生成的Sql语句，并还回执行的Sql语句。
        /// </summary>
        string QueryData();
        /// <summary>
        /// 查询指定的 DataTable
        /// </summary>
        /// <param name="newDataTable">DataTable</param>
        void QueryData(DataTable newDataTable);

        /// <summary>
        /// 保存页面中各网格列表的数据。
        /// </summary>
        /// <param name="newCommand">命令</param>
        /// <returns>保存的SQL语句。</returns>
        string SaveData(AudiOperation newCommand);

        /// <summary>
        /// 为网格控件起命令处理。
        /// </summary>
        /// <param name="e">单元格命令事件</param>
        void DataGridItemCommand(DataGridCommandEventArgs e);

        /// <summary>
        /// 显示数据行数据到UI界面上
        /// </summary>
        /// <param name="newDataRow">指定的数据行</param>
        void DisplayDataToUi(DataRow newDataRow);

        /// <summary>
        /// 清除UI界面上的数据(实现UI界面新增时初始化)
        /// </summary>
        void ClearDataToUi();
        /// <summary>
        /// 绑定详细控件区中的Label控件
        /// 格式：
        ///  前缀（如：DetailTable_） + 列名
        /// </summary>
        void BindDetailControlLabel();
        /// <summary>
        /// 处理网格控件的页码。(如没有使用需要,可以置空。)
        /// </summary>
        /// <param name="e">单元格页码事件</param>
        void DataGridPageIndexChanged(DataGridPageChangedEventArgs e);
    }
}
