/*
 * Static helpers that set up a list control's data source, optionally loading the rows through
 * IDataObject first.
 */
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data;

namespace Core.DataObject.BasedWebForm
{
    public class WebFormUtility
    {
        /// <summary>
        /// 私有化构造函数
        /// </summary>
        private WebFormUtility() { }

        public static void BindDropDownList(System.Data.DataTable dataTable, ListControl dropDownList, string textField, string valueField)
        {
            // Adds an empty row at index 0 of the passed table itself, so the caller's table gains
            // that row and the list gets a blank first item; the new row's columns take their
            // default values.
            DataRow row = dataTable.NewRow();
            dataTable.Rows.InsertAt(row, 0);

            // Only the binding settings are assigned here, so DataBind must still be called to
            // fill the list.
            dropDownList.DataSource = dataTable;
            dropDownList.DataTextField = textField;
            dropDownList.DataValueField = valueField;
        }

        public static void BindDropDownList(IDataObject dataObject, string sql, ListControl dropDownList, string textField, string valueField)
        {
            System.Data.DataTable dataTable = dataObject.GetDataTableBySql(sql);
            BindDropDownList(dataTable, dropDownList, textField, valueField);
        }
    }
}
