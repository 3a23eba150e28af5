using System.Collections.Generic;
using System.Data;
using System.Web.UI.WebControls;

namespace velvaNex.DataObject.BasedWebForm
{
    /// <summary>
    /// WebFormUtility 用于网页基础的类
    /// </summary>
    public class WebFormUtility
    {
        /// <summary>
        /// The private constructor keeps this class static-only.
        /// </summary>
        private WebFormUtility()
        { }

        /// <summary>
        /// BindDropDownList 
        /// </summary>
        /// <param name="dataTable">数据表</param>
        /// <param name="dropDownList">DropDownList控件</param>
        /// <param name="textField">显示字段</param>
        /// <param name="valueField">控件值字段</param>
        public static void BindDropDownList(DataTable dataTable, ListControl dropDownList, string textField, string valueField)
        {
            //默认第一值为空
            DataRow defaultDataRow =dataTable.NewRow();                 
            // Inserting the blank row at index 0 makes it the first list item, so nothing is
            // preselected; the caller's table is changed, and calling twice adds two blank rows.
            dataTable.Rows.InsertAt(defaultDataRow,0);
            // Only the source and field names are set; the caller must still call DataBind for the
            // list to fill.
            dropDownList.DataSource = dataTable;
            dropDownList.DataTextField = textField;
            dropDownList.DataValueField = valueField;
        }

        /// <summary>
        /// BindDropDownList 带第一空白值，方法的列表控件。
        /// </summary>
        /// <param name="dataObject">已连接的数据访问对象</param>
        /// <param name="sql">Sql 语句</param>
        /// <param name="dropDownList">List 的基类控件，如DropDownList，RadioButtonList, ListBox。</param>
        /// <param name="textField">指定为选择列表中项显示哪一列。</param>
        /// <param name="valueField">指定为选择列表中项取哪一列当控件的值。示：Cn</param>
        public static void BindDropDownList(IDataObject dataObject, string sql, ListControl dropDownList, string textField, string valueField)
        {
            // The whole query result is bound, so the SQL must return the text and value columns.
            DataTable dt = dataObject.GetDataTableBySql(sql);
            BindDropDownList(dt, dropDownList, textField, valueField);
        }
    }
}
