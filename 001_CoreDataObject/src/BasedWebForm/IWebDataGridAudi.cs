/*
 * Contract for a web page that edits records through a DataGrid: rows load from SQL or a
 * DataTable, saves run as New, Update or Delete, and one row can be shown in or cleared from the
 * detail controls.
 */
using System.Web.UI.WebControls;
using System.Data;

namespace Core.DataObject.BasedWebForm
{
    public enum AudiOperation
    {
        New,
        Update,
        Delete
    };

    public interface IWebDataGridAudi
    {
        void QueryData(string newSql);
        string QueryData();
        void QueryData(DataTable newDataTable);
        string SaveData(AudiOperation newCommand);

        void DataGridItemCommand(System.Web.UI.WebControls.DataGridCommandEventArgs e);
        void DisplayDataToUi(DataRow newDataRow);
        void ClearDataToUi();
        void BindDetailControlLabel();

        void DataGridPageIndexChanged(DataGridPageChangedEventArgs e);
    }
}
