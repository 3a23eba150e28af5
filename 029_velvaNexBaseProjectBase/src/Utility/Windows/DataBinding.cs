/*
 * Binds a DataTable to WinForms list controls, namely ListBox, CheckedListBox, ComboBox, the
 * ComboBox hosted in a ToolStripComboBox, and DataGridViewComboBoxColumn, through one shared
 * instance from GetInstance. Every four-argument method follows the same order: reject a null
 * table, copy it, check that the display and value columns exist, detach the old data source,
 * clear the items, then attach the copy and the member names. Each three-argument overload passes
 * its display column again as the value column. Because the control receives the copy, later edits
 * to the caller's table do not reach it.
 */
using velvaNex.Base.ProjectBase.ProjectException;
using velvaNex.Base.ProjectBase.ProjectException.PGSQL;
using System;
using System.Data;
using System.Windows.Forms;

namespace velvaNex.Base.ProjectBase.Utility.Windows
{
    /// <summary>
    /// <para>說明/Description:</para>
    /// <para>　資料繫結工具物件</para>
    /// <para>功能/Function:</para>
    /// <para>　繫結資料來源至指定的ListBox元件</para>
    /// <para>　繫結資料來源至指定的ComboBox元件</para>
    /// <para>　繫結資料來源至指定的ToolStripComboBox元件</para>
    /// </summary>
    public class DataBinding : velvaNex.Base.ProjectBase.Utility.Windows.IDataBinding
    {
        /// <summary>
        /// 資料繫結工具物件。
        /// </summary>
        private static DataBinding DataBindingUtility = null;
        /// <summary>
        /// 執行緒鎖定物件。
        /// </summary>
        private static object UtilityLock = typeof(DataBinding);

        /// <summary>
        /// 取得Instance。
        /// </summary>
        /// <returns></returns>
        public static DataBinding GetInstance()
        {
            // The lock makes the null check and the creation one step, so concurrent first calls
            // share a single instance.
            lock (UtilityLock)
            {
                if (DataBindingUtility == null) 
                    DataBindingUtility = new DataBinding();
                return DataBindingUtility;
            }
        }

        /// <summary>
        /// 建構子。
        /// </summary>
        private DataBinding()
        { }

        /// <summary>
        /// 繫結資料來源至指定的ListBox元件。
        /// </summary>
        /// <param name="paramListBox">指定的ListBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">指定的資料來源內的欄位作為顯示文字依據。</param>
        /// <param name="paramValueMember">指定的資料來源內的欄位作為值依據。</param>
        public void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember)
        {
            #region 繫結至ListBox
            // 1. 檢查DataSource是否為NULL，若為NULL，直接Throw Exception
            if (paramDataSource == null)
                throw new ExceptionNullReference("指定的資料來源不得為NULL");

            DataTable dtbDataSource = paramDataSource.Copy();   //複製一份來源資料，以避免DataSource在繫結時，因資料來源的顯示欄位或值欄位變更而造成Exception.

            // 2. 檢查是否有指定的顯示或值依據的欄位名稱，若有一欄位名稱不存在，直接Throw Exception
            if (paramDataSource.Columns.Contains(paramDisplayMember) == false)
                throw new ExceptionNullReference("指定的Display Member不在指定的資料來源中");
            // Both checks run against the caller's table, which has the same columns as the copy;
            // an absent column throws ExceptionNullReference before the control is touched, so a
            // failed call leaves the control's current binding in place.
            if (paramDataSource.Columns.Contains(paramValueMember) == false)
                throw new ExceptionNullReference("指定的Value Member不在指定的資料來源中");

            // 3. 綁定資料來源
            paramListBox.DataSource = null;
            // DataSource is set to null first because WinForms refuses to change Items while a
            // data source is bound; the clear then drops any items added by hand.
            paramListBox.Items.Clear();
            // Here the copy is attached before DisplayMember and ValueMember are set.
            paramListBox.DataSource = dtbDataSource;
            paramListBox.DisplayMember = paramDisplayMember;
            paramListBox.ValueMember = paramValueMember;
            #endregion
        }
        /// <summary>
        /// 繫結資料來源至指定的ListBox元件。
        /// </summary>
        /// <param name="paramListBox">指定的ListBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">資料來源內的欄位作為顯示文字依據。</param>
        public void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember)
        {
            // Passing the display column twice makes the selected value the same field as the
            // shown text; for a table with a dept_name column, each item shows a name and also
            // returns that name as its value.
            this.BindListBox(ref paramListBox, paramDataSource, paramDisplayMember, paramDisplayMember);
        }

        /// <summary>
        /// 繫結資料來源至指定的CheckedListBox元件。
        /// </summary>
        /// <param name="paramCheckedListBox">指定的CheckedListBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">指定的資料來源內的欄位作為顯示文字依據。</param>
        /// <param name="paramValueMember">指定的資料來源內的欄位作為值依據。</param>
        public void BindCheckedListBox(ref CheckedListBox paramCheckedListBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember)
        {
            #region 繫結至CheckedListBox
            // 1. 檢查DataSource是否為NULL，若為NULL，直接Throw Exception
            if (paramDataSource == null)
                throw new ExceptionNullReference("指定的資料來源不得為NULL");

            DataTable dtbDataSource = paramDataSource.Copy();   //複製一份來源資料，以避免DataSource在繫結時，因資料來源的顯示欄位或值欄位變更而造成Exception.

            // 2. 檢查是否有指定的顯示或值依據的欄位名稱，若有一欄位名稱不存在，直接Throw Exception
            if (paramDataSource.Columns.Contains(paramDisplayMember) == false)
                throw new ExceptionNullReference("指定的Display Member不在指定的資料來源中");
            if (paramDataSource.Columns.Contains(paramValueMember) == false)
                throw new ExceptionNullReference("指定的Value Member不在指定的資料來源中");

            // 3. 綁定資料來源
            paramCheckedListBox.DataSource = null;
            // Same detach-then-clear order as the ListBox path, so Items can be modified.
            paramCheckedListBox.Items.Clear();
            // As with ListBox, the copy is attached before the member names are set.
            paramCheckedListBox.DataSource = dtbDataSource;
            paramCheckedListBox.DisplayMember = paramDisplayMember;
            paramCheckedListBox.ValueMember = paramValueMember;
            #endregion
        }
        /// <summary>
        /// 繫結資料來源至指定的CheckedListBox元件。
        /// </summary>
        /// <param name="paramCheckedListBox">指定的CheckedListBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">資料來源內的欄位作為顯示文字依據。</param>
        public void BindCheckedListBox(ref CheckedListBox paramCheckedListBox, DataTable paramDataSource, string paramDisplayMember)
        {
            // The display column doubles as the value column, as in the ListBox overload.
            this.BindCheckedListBox(ref paramCheckedListBox, paramDataSource, paramDisplayMember, paramDisplayMember);
        }

        /// <summary>
        /// 繫結資料來源至指定的ComboBox元件。
        /// </summary>
        /// <param name="paramComboBox">指定的ComboBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">指定的資料來源內的欄位作為顯示文字依據。</param>
        /// <param name="paramValueMember">指定的資料來源內的欄位作為值依據。</param>
        public void BindComboBox(ref ComboBox paramComboBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember)
        {
            #region 繫結至ComboBox
            // 1. 檢查DataSource是否為NULL，若為NULL，直接Throw Exception
            if (paramDataSource == null)
                throw new ExceptionNullReference("指定的資料來源不得為NULL");

            DataTable dtbDataSource = paramDataSource.Copy();   //複製一份來源資料，以避免DataSource在繫結時，因資料來源的顯示欄位或值欄位變更而造成Exception.

            // 2. 檢查是否有指定的顯示或值依據的欄位名稱，若有一欄位名稱不存在，直接Throw Exception
            if (paramDataSource.Columns.Contains(paramDisplayMember) == false)
                throw new ExceptionNullReference("指定的Display Member不在指定的資料來源中");
            if (paramDataSource.Columns.Contains(paramValueMember) == false)
                throw new ExceptionNullReference("指定的Value Member不在指定的資料來源中");

            // 3. 綁定資料來源
            paramComboBox.DataSource = null;
            // Detaching before the clear keeps Items modifiable, as in the ListBox path.
            paramComboBox.Items.Clear();
            // For ComboBox the member names are set before the copy is attached, the reverse of
            // the ListBox path, so the names are already in place when the control fills its list.
            paramComboBox.DisplayMember = paramDisplayMember;
            paramComboBox.ValueMember = paramValueMember;
            paramComboBox.DataSource = dtbDataSource;
            #endregion
        }
        /// <summary>
        /// 繫結資料來源至指定的ComboBox元件。
        /// </summary>
        /// <param name="paramComboBox">指定的ComboBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">資料來源內的欄位作為顯示文字依據。</param>
        public void BindComboBox(ref ComboBox paramComboBox, DataTable paramDataSource, string paramDisplayMember)
        {
            // The display column doubles as the value column.
            this.BindComboBox(ref paramComboBox, paramDataSource, paramDisplayMember, paramDisplayMember);
        }

        /// <summary>
        /// 繫結資料來源至指定的ToolStripComboBox元件。
        /// </summary>
        /// <param name="paramComboBox">指定的ToolStripComboBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">指定的資料來源內的欄位作為顯示文字依據。</param>
        /// <param name="paramValueMember">指定的資料來源內的欄位作為值依據。</param>
        public void BindToolStripComboBox(ref ToolStripComboBox paramComboBox, DataTable paramDataSource,
            string paramDisplayMember, string paramValueMember)
        {
            #region 繫結至ToolStripComboBox
            // 1. 檢查DataSource是否為NULL，若為NULL，直接Throw Exception
            if (paramDataSource == null)
                throw new ExceptionNullReference("指定的資料來源不得為NULL");

            DataTable dtbDataSource = paramDataSource.Copy();   //複製一份來源資料，以避免DataSource在繫結時，因資料來源的顯示欄位或值欄位變更而造成Exception.

            // 2. 檢查是否有指定的顯示或值依據的欄位名稱，若有一欄位名稱不存在，直接Throw Exception
            if (paramDataSource.Columns.Contains(paramDisplayMember) == false)
                throw new ExceptionNullReference("指定的Display Member不在指定的資料來源中");
            if (paramDataSource.Columns.Contains(paramValueMember) == false)
                throw new ExceptionNullReference("指定的Value Member不在指定的資料來源中");

            // 3. 綁定資料來源
            paramComboBox.ComboBox.DataSource = null;
            // Works on the ComboBox hosted inside the ToolStripComboBox, since the binding
            // properties belong to that inner control; the steps and their order match
            // BindComboBox.
            paramComboBox.ComboBox.Items.Clear();
            paramComboBox.ComboBox.DisplayMember = paramDisplayMember;
            paramComboBox.ComboBox.ValueMember = paramValueMember;
            paramComboBox.ComboBox.DataSource = dtbDataSource;
            #endregion
        }
        /// <summary>
        /// 繫結資料來源至指定的ToolStripComboBox元件。
        /// </summary>
        /// <param name="paramComboBox">指定的ToolStripComboBox元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">資料來源內的欄位作為顯示文字依據。</param>
        public void BindToolStripComboBox(ref ToolStripComboBox paramComboBox, DataTable paramDataSource, string paramDisplayMember)
        {
            // The display column doubles as the value column.
            this.BindToolStripComboBox(ref paramComboBox, paramDataSource, paramDisplayMember, paramDisplayMember);
        }

        /// <summary>
        /// 繫結資料來源至指定的DataGridViewComboBoxColumn元件。
        /// </summary>
        /// <param name="paramDataGridViewComboBoxColumn">指定的DataGridViewComboBoxColumn元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">指定的資料來源內的欄位作為顯示文字依據。</param>
        /// <param name="paramValueMember">指定的資料來源內的欄位作為值依據。</param>
        public void BindDataGridViewComboBoxColumn(ref DataGridViewComboBoxColumn paramDataGridViewComboBoxColumn,
            DataTable paramDataSource,
            string paramDisplayMember, string paramValueMember)
        {
            #region 繫結至DataGridViewComboBoxColumn
            // 1. 檢查DataSource是否為NULL，若為NULL，直接Throw Exception
            if (paramDataSource == null)
                throw new ExceptionNullReference("指定的資料來源不得為NULL");

            DataTable dtbDataSource = paramDataSource.Copy();   //複製一份來源資料，以避免DataSource在繫結時，因資料來源的顯示欄位或值欄位變更而造成Exception.

            // 2. 檢查是否有指定的顯示或值依據的欄位名稱，若有一欄位名稱不存在，直接Throw Exception
            if (paramDataSource.Columns.Contains(paramDisplayMember) == false)
                throw new ExceptionNullReference("指定的Display Member不在指定的資料來源中");
            if (paramDataSource.Columns.Contains(paramValueMember) == false)
                throw new ExceptionNullReference("指定的Value Member不在指定的資料來源中");

            // 3. 綁定資料來源
            paramDataGridViewComboBoxColumn.DataSource = null;
            // The column's Items list is cleared once its data source is detached, leaving the
            // copied table as the only source of choices.
            paramDataGridViewComboBoxColumn.Items.Clear();
            // Like ListBox, the copy is attached before the member names.
            paramDataGridViewComboBoxColumn.DataSource = dtbDataSource;
            paramDataGridViewComboBoxColumn.DisplayMember = paramDisplayMember;
            paramDataGridViewComboBoxColumn.ValueMember = paramValueMember;
            #endregion
        }
        /// <summary>
        /// 繫結資料來源至指定的DataGridViewComboBoxColumn元件。
        /// </summary>
        /// <param name="paramDataGridViewComboBoxColumn">指定的DataGridViewComboBoxColumn元件。</param>
        /// <param name="paramDataSource">指定的資料來源。</param>
        /// <param name="paramDisplayMember">指定的資料來源內的欄位作為顯示文字依據。</param>
        public void BindDataGridViewComboBoxColumn(ref DataGridViewComboBoxColumn paramDataGridViewComboBoxColumn,
            DataTable paramDataSource, string paramDisplayMember)
        {
            // The display column doubles as the value column.
            this.BindDataGridViewComboBoxColumn(ref paramDataGridViewComboBoxColumn, paramDataSource, paramDisplayMember, paramDisplayMember);
        }
    }
}
