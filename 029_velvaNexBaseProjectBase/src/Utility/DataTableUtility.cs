/*
 * Extension helpers move data between DataTables and WinForms DataGridViews: one copies a table's
 * column names and types, one gathers the bound rows whose selection column holds "Y", and one
 * flattens a grid's cell values into a new table named by header text. The methods share no state.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace velvaNex.Base.ProjectBase.Utility
{
    public static class DataTableUtility
    {
        //傳入1個DataTable，複製其欄位到自己
        //本來是用GridView.Columns.AddRange，但受限於GridView1的ItemTemplate一定要實作到指定欄位，否則會報錯
        //這會造成事實上使用其他欄位無用，所以不能這麼做.
        //應用于"報表↗諮詢綜合↗查詢"畫面上的修改欄位
        public static void CopyTableColumns(this DataTable paramSource, DataTable paramTarget)
        {
            // Existing target columns are dropped first, so the target ends up with the source's
            // column names and types in the same order.
            paramTarget.Columns.Clear();
            for (int i = 0; i <= paramSource.Columns.Count - 1; i++)
            {
                paramTarget.Columns.Add(paramSource.Columns[i].ColumnName, paramSource.Columns[i].DataType);
            }
        }

        /// <summary>
        /// 傳入dataGridView1，找到"選扣"欄位值為Y的所有資料，取出來成為data1 例如: 品牌過帳、跨站過帳、... 
        /// </summary>
        public static DataTable GetSelectData(this System.Windows.Forms.DataGridView paramGridView, string paramSelectColumnName)
        {
            // DataSource must be a DataTable or the cast throws. Copy keeps its schema, and the
            // Clear below empties the rows, so only the selected rows come back.
            DataTable dt = ((DataTable)paramGridView.DataSource).Copy();
            DataRow selectrow = null;
            try
            {
                dt.Clear();
                for (int i = 0; i <= paramGridView.RowCount - 1; i++)
                {
                    if (paramGridView[paramSelectColumnName, i].Value != null)
                    {
                        // The match is exact: null cells were already skipped, and "y" or "Yes" is
                        // not selected.
                        if (paramGridView[paramSelectColumnName, i].Value.ToString() == "Y")
                        {
                            // The underlying DataRow is imported instead of the cell texts, so the
                            // result keeps the original typed values.
                            DataRowView rowview = (DataRowView)paramGridView.Rows[i].DataBoundItem;
                            selectrow = rowview.Row;

                            dt.ImportRow(selectrow);
                        }
                    }
                }
            }
            finally
            {
                selectrow = null;
            }

            return dt;
        }


        //特殊情況下，有些datatable會出現.ColumnName帶"$"符號的問題.
        //而.ColumnName.Substring(0,.ColumnName.IndexOf('$')),又會造成吐高機匯出.XLS時，圖樣匯出無法處理.
        //所以另外撰寫本function，比先前WinClientUtility.ExportToDataTable有更好的效果，且相容.
        public static DataTable ExportToTable(this DataGridView paramGridView)
        {
            DataTable dt = new DataTable();
            DataGridViewColumn _c = null;
            DataRow ndr = null;
            DataGridView _gridview = paramGridView;
            List<string> _cols = new List<string>();

            for (int j = 0; j <= _gridview.ColumnCount - 1; j++)
            {
                _c = _gridview.Columns[j];
                if (!_c.Visible)
                {
                    // Hidden columns are still added below, so table column j lines up with grid
                    // column j while copying; they are removed by name after filling.
                    _cols.Add(_c.DataPropertyName == "" ? _c.Name : _c.DataPropertyName);
                }
                // Columns get no type, so every value is stored as a string; a blank
                // DataPropertyName falls back to the column Name.
                dt.Columns.Add(_c.DataPropertyName == "" ? _c.Name : _c.DataPropertyName);
            }
            for (int i = 0; i <= _gridview.RowCount - 1; i++)
            {
                ndr = dt.NewRow();
                for (int j = 0; j <= _gridview.ColumnCount - 1; j++)
                {
                    if (_gridview[j, i].Value != null)
                        ndr[j] = _gridview[j, i].Value.ToString();
                }
                dt.Rows.Add(ndr);
                // Accepting each row leaves it Unchanged instead of Added.
                ndr.AcceptChanges();
            }
            foreach (string _col in _cols)
            {
                dt.Columns.Remove(_col);
            }

            //需求：因應網版單匯出時，取給CZ得名稱，而不是直接取欄位名稱
            for (int i2 = 0; i2 <= _gridview.ColumnCount - 1; i2++)
            {
                _c = _gridview.Columns[i2];
                for (int j2 = 0; j2 <= dt.Columns.Count - 1; j2++)
                {
                    // Matching is on DataPropertyName only, so a column named from its Name keeps
                    // that name. For example, DataPropertyName "Qty" with HeaderText "Quantity"
                    // becomes "Quantity".
                    if (_c.DataPropertyName == dt.Columns[j2].ColumnName)
                        dt.Columns[j2].ColumnName = !string.IsNullOrEmpty(_c.HeaderText) ? _c.HeaderText : ((!string.IsNullOrEmpty(_c.DataPropertyName)) ? _c.DataPropertyName : _c.Name);
                }
            }

            return dt;
        }
    }
}
