/*
 * ITemplate that fills one DataGrid header or item cell with a control chosen by a type string:
 * Header, Label, TextBox, DropDownList, CheckBox or Footer; any other string adds nothing. The
 * constructors only store column settings, except that the lookup overload also loads the whole
 * reference table through SimpleDataObject when a table name is given. InstantiateIn creates the
 * control and, for data controls, hooks a DataBinding handler. When the grid binds, each handler
 * reads its column from the row's DataRowView, fixes the pixel width and fills the control. Labels
 * and drop-down lists use the loaded reference table to turn stored codes into display text.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Data;

namespace Core.DataObject.BasedWebForm
{
    /// <summary>
    /// DataGridTemplate 類別提供使用者動態的產生資料命名規則表格中元素的方法。
    /// </summary>
    public class DataGridTemplate10 : ITemplate
    {
        /// <summary>
        /// 欄位名稱。
        /// </summary>
        private string columnName;
        /// <summary>
        /// 資料型態。
        /// </summary>
        private Type dataType;
        /// <summary>
        /// 是否為數字欄位
        /// </summary>
        private bool isNumberColumn = true;
        /// <summary> /// 是否為唯讀
        /// </summary> 
        private string readOnly = "N";
        /// <summary>
        /// 標題元件。
        /// </summary>
        private Label lbHeader;
        /// <summary>
        /// 樣版類型。
        /// </summary>
        private string templeteType;
        /// <summary>
        /// 參考表格名稱。
        /// </summary>
        private string referenceTable;

        /// <summary>
        /// 表格欄位。
        /// </summary>
        private string textColumn;
        /// <summary>
        /// 表格鏈結欄位。
        /// </summary>
        private string valueColumn;
        /// <summary>
        /// 欄位寬度。
        /// </summary>
        private int columnWith;
        /// <summary>
        /// 資料表格物件。
        /// </summary>
        private System.Data.DataTable dataTable;
        /// <summary>
        /// 標題元件。
        /// </summary>
        private const string HEADER = "Header";
        /// <summary>
        /// Label元件
        /// </summary>
        private const string LABEL = "Label";
        /// <summary>
        /// TextBox元件。
        /// </summary>
        private const string TEXTBOX = "TextBox";
        /// <summary>
        /// DropDownList元件。
        /// </summary>
        private const string DROPDOWNLIST = "DropDownList";
        /// <summary>
        /// CheckBox元件。
        /// </summary>
        private const string CHECKBOX = "CheckBox";
        /// <summary>
        /// Footer表格結尾處。
        /// </summary>
        private const string FOOTER = "Footer";
        /// <summary>
        /// Freight欄位。
        /// </summary>
        private const string FREIGHT = "Freight";
        /// <summary>
        /// 欄位屬性。
        /// </summary>
        private const string COLUMN = "column";
        /// <summary>
        /// Label元件物件。
        /// </summary>
        private Label label = new Label();
        /// <summary>
        /// TextBox元件物件。
        /// </summary>
        private TextBox textBox = new TextBox();
        /// <summary>
        /// DropDownList元件物件。
        /// </summary>
        private DropDownList dropDownList = new DropDownList();
        /// <summary>
        /// CheckBox元件物件。
        /// </summary>
        private CheckBox checkBox = new CheckBox();
        /// <summary>
        /// 資料元件。
        /// </summary>
        private DataObject.IDataObject basedDataObject = new DataObject.SimpleDataObject();

        /// <summary>
        /// Receives a merged copy of the reference table in the lookup constructor; the binding
        /// handlers read dataTable instead.
        /// </summary>
        private System.Data.DataSet dataSet = new System.Data.DataSet();
        /// <summary>
        /// 建立表格欄位模板物件。
        /// </summary>
        /// <param name="newColumnName">資料表格名稱。</param>
        /// <param name="newTempleteType">模板類別。</param>
        /// <param name="newDataType">欄位資料類型。</param>
        /// <param name="newColumnWidth">欄位寬度。</param>
        /// <param name="newReadOnly">Control是否唯讀。</param>
        public DataGridTemplate10(string newColumnName, string newTempleteType, Type newDataType, int newColumnWidth, string newReadOnly)
        {
            // This overload leaves referenceTable, textColumn, valueColumn and dataTable unset, so
            // BindDataLabel skips the code-to-text lookup.
            columnName = newColumnName;
            templeteType = newTempleteType;
            dataType = newDataType;
            columnWith = newColumnWidth;
            // readOnly is only consulted for TextBox cells, where "Y" locks the box.
            readOnly = newReadOnly;
        }
        /// <summary>
        /// 建立表格欄位模板物件。
        /// </summary>
        /// <param name="newColumnName">資料表格名稱。</param>
        /// <param name="newTempleteType">模板類別。</param>
        /// <param name="newDataType">資料類型。</param>
        /// <param name="newReferenceTable">參考表格。</param>
        /// <param name="newTextColumn">文字欄位。</param>
        /// <param name="newValueColumn">資料欄位。</param>
        /// <param name="newColumnWidth">欄位寬度。</param>
        /// <param name="newReadOnly">Control是否唯讀。</param>
        public DataGridTemplate10(string newColumnName, string newTempleteType, Type newDataType, string newReferenceTable,
            string newTextColumn, string newValueColumn, int newColumnWidth, string newReadOnly)
        {
            columnName = newColumnName;
            templeteType = newTempleteType;
            dataType = newDataType;
            columnWith = newColumnWidth;
            readOnly = newReadOnly;
            textColumn = newTextColumn;
            referenceTable = newReferenceTable;
            // newValueColumn and newReferenceTable must not be null, since Equals is called on
            // them. An empty ValueField means the reference table is keyed by a column with the
            // same name as the grid column.
            if (newValueColumn.Equals(""))
                valueColumn = newColumnName;
            else valueColumn = newValueColumn;

            // The reference table is loaded only when a name is given; otherwise dataTable stays
            // unset.
            if (!referenceTable.Equals(""))
            {
                // Each template built this way runs its own full-table query.
                // DataGridColumnGenerate10 builds two per visible referenced column on every
                // regeneration: the item template and the edit template.
                dataTable = (basedDataObject.GetDataTableBySql("Select * From  " + referenceTable));
                // Naming the table makes the merge into dataSet keep it under the reference
                // table's name.
                dataTable.TableName = referenceTable;
                dataSet.Merge(dataTable);
            }
        }

        /// <summary>
        /// 實作INamingContainer容器產生表格欄位模板。
        /// </summary>
        /// <param name="container">控制項。</param>
        public void InstantiateIn(Control container)
        {
            // Type strings are compared case-sensitively. InstantiateIn runs once per grid item,
            // so each branch creates a fresh control rather than reusing the field's initial
            // instance.
            if (templeteType.Equals(HEADER))
            {
                // For header templates, columnName holds the display title passed in, which
                // DataGridColumnGenerate10 takes from ChineseName.
                lbHeader = new Label();
                lbHeader.Text = columnName;
                container.Controls.Add(lbHeader);
            }
            else if (templeteType.Equals(LABEL))
            {
                label = new Label();
                label.DataBinding += new EventHandler(BindDataLabel);
                container.Controls.Add(label);
            }
            else if (templeteType.Equals(TEXTBOX))
            {
                textBox = new TextBox();
                textBox.DataBinding += new EventHandler(BindDataText);
                // The ID is the column name. It becomes the third ':'-separated part of the posted
                // form key, which WebDataGridAudiBase uses as the field name when rebuilding
                // edited values.
                textBox.ID = columnName;
                container.Controls.Add(textBox);
            }
            else if (templeteType.Equals(DROPDOWNLIST))
            {
                dropDownList = new DropDownList();
                dropDownList.DataBinding += new EventHandler(BindDataDropList);
                dropDownList.ID = columnName;
                container.Controls.Add(dropDownList);
            }
            else if (templeteType.Equals(CHECKBOX))
            {
                checkBox = new CheckBox();
                checkBox.DataBinding += new EventHandler(BindDataCheckBox);
                checkBox.ID = columnName;
                container.Controls.Add(checkBox);
            }
            else if (templeteType.Equals(FOOTER))
            {
                // Footer reuses the lbHeader field, which only a Header call on this same instance
                // assigns.
                lbHeader.Text = "<I>Footer</I>";
                container.Controls.Add(lbHeader);
            }
        }

        /// <summary>
        /// 產生DataGrid每欄位資料值。
        /// </summary>
        /// <param name="sender">事件source。</param>
        /// <param name="e">事件引數物件。</param>
        private void BindDataLabel(Object sender, EventArgs e)
        {
            //取得Label物件參考傳到DataGrid物件。
            Label label = (Label)sender;
            // Inside a DataGrid template the naming container is the DataGridItem. Its DataItem is
            // a DataRowView when the grid is bound to a DataTable.
            DataGridItem datagridItem = (DataGridItem)label.NamingContainer;
            //鎖定欄位寬度。
            Unit u = new Unit(columnWith, UnitType.Pixel);
            // The configured width is applied in pixels.
            label.Width = u;
            //設定欄位值。
            label.Text = ((DataRowView)datagridItem.DataItem)[columnName].ToString();
            //如果為Datetime格式，則去除後面的時間字眼。            
            if (dataType == typeof(DateTime))
            {
                // For DateTime columns, only the text before the first space is kept, which is the
                // date part of the default string form.
                char[] charSeparators = { ' ' };
                label.Text = label.Text.Split(charSeparators)[0];
            }
            // A column named exactly Freight turns red when its value is below 50. Its text must
            // parse as a double, or Convert throws.
            if (columnName.Equals(FREIGHT))
            {
                if (Convert.ToDouble(label.Text) < 50.0)
                    label.BackColor = System.Drawing.Color.Red;
            }
            //設定欄位值。
            if (referenceTable != null && !referenceTable.Equals("") && label.Text != null && !label.Text.Equals(""))
            {
                // The stored value is looked up in the reference table by valueColumn, and the
                // first match's textColumn replaces it. String keys are quoted with single quotes
                // doubled; for example, O'K becomes valueColumn='O''K'. int and short keys go
                // unquoted. If no row matches, indexing [0] throws.
                Type referenceValueType = dataTable.Columns[valueColumn].DataType;
                if (referenceValueType == typeof(string))
                {
                    label.Text = dataTable.Select(valueColumn + "='" + label.Text.Replace("'", "''") + "'")[0][textColumn].ToString();
                }
                else
                    if (referenceValueType == typeof(int) || referenceValueType == typeof(short) ||
                        referenceValueType == typeof(int))
                {
                    label.Text = dataTable.Select(valueColumn + "=" + label.Text)[0][textColumn].ToString();
                }
            }
            // Flags the cell with a "column" attribute of True or False. isNumberColumn starts
            // true and is only ever set false. Once one value, including an empty one, fails to
            // parse, every later cell bound by this template instance is marked False.
            try
            {
                Convert.ToDouble(label.Text);

            }
            catch (FormatException)
            {
                isNumberColumn = false;
            }
            label.Attributes.Add(COLUMN, isNumberColumn.ToString());
        }

         /// <summary>
        /// 產生DataGrid每欄位資料值。
        /// </summary>
        /// <param name="sender">事件source。</param>
        /// <param name="e">事件引數物件。</param>
        private void BindDataText(Object sender, EventArgs e)
        {
            //取得TextBox物件參考傳到DataGrid物件。
            TextBox textBox = (TextBox)sender;
           
            //取得DataGrid內的DataGridItem參考。
            DataGridItem dataGridItem = (DataGridItem)textBox.NamingContainer;
            //鎖定欄位寬度。
            Unit u = new Unit(columnWith, UnitType.Pixel);
            // The edit box gets the configured pixel width.
            textBox.Width = u;
            //設定欄位值。
            textBox.Text = ((DataRowView)dataGridItem.DataItem)[columnName].ToString();
            //如果為Datetime格式，則去除後面的時間字眼。
            if (dataType == typeof(DateTime))
            {
                char[] charSeparators = { ' ' };
                // DateTime values keep only the part before the first space, as in BindDataLabel.
                textBox.Text = textBox.Text.Split(charSeparators)[0];
            }

            // Only exactly "Y" locks the box; blank or "N" leaves it editable.
            if(readOnly.Equals("Y"))
            {
                textBox.ReadOnly = true;
                // Locked boxes are shown grey with white text.
                textBox.BackColor = System.Drawing.Color.Gray;
                textBox.ForeColor = System.Drawing.Color.White;
            }
        }

        /// <summary>
        /// 產生CheckBox每欄位資料值。
        /// </summary>
        /// <param name="sender">事件source。</param>
        /// <param name="e">事件引數物件。</param>
        private void BindDataCheckBox(Object sender, EventArgs e)
        {
            //取得CheckBox物件參考傳到DataGrid物件。
            CheckBox checkBox = (CheckBox)sender;
            //取得DataGrid內的DataGridItem參考。
            DataGridItem dataGridItem = (DataGridItem)checkBox.NamingContainer;
            //鎖定欄位寬度。
            Unit u = new Unit(columnWith, UnitType.Pixel);
            // The checkbox is checked only when the stored value's text is exactly "on"; anything
            // else, including empty, leaves it unchecked.
            checkBox.Width = u;
            //設定欄位值。
            if (((DataRowView)dataGridItem.DataItem)[columnName].ToString().Equals("on"))
                checkBox.Checked = true;
            else
                checkBox.Checked = false;
        }

        /// <summary>
        /// 產生DropDownList每欄位資料值。
        /// </summary>
        /// <param name="sender">事件source。</param>
        /// <param name="e">事件引數物件。</param>
        private void BindDataDropList(Object sender, EventArgs e)
        {
            //取得DropDownList物件參考傳到DataGrid物件。
            DropDownList dropDownList = (DropDownList)sender;
            //取得DataGrid內的DataGridItem參考。
            DataGridItem dataGridItem = (DataGridItem)dropDownList.NamingContainer;
            //鎖定欄位寬度。
            Unit u = new Unit(columnWith, UnitType.Pixel);
            // The drop-down gets the configured pixel width.
            dropDownList.Width = u;
            //設定欄位值。
            dropDownList.DataTextField = textColumn;
            // The list shows textColumn and submits valueColumn, which falls back to the grid
            // column name when no ValueField is configured.
            dropDownList.DataValueField = valueColumn;
            //insert a empty row
            DataTable listTable = dataTable.Copy();
            // The blank first entry goes into a copy, so the shared dataTable stays unchanged and
            // the blank row is not repeated on each binding.
            DataRow newDataRow = listTable.NewRow();
            listTable.Rows.InsertAt(newDataRow, 0);
            dropDownList.DataSource = listTable;
            // The current row's stored value, as text, is set as the selected value.
            dropDownList.SelectedValue = ((DataRowView)dataGridItem.DataItem)[columnName].ToString();
        }


    }
}
