/*
 * Binds a DataTable to an ASP.NET DropDownList or ListBox, with one column as item text and one as
 * item value. Each full overload first checks that the table is non-null and contains both
 * columns, then clears the control and binds it to a copy of the table. The shorter overloads use
 * the same column for both text and value. The class hands out one shared instance that has no
 * instance fields.
 */
using System;
using System.Data;
using velvaNex.Base.ProjectBase.ProjectException;
using System.Web.UI.WebControls;
using System.Web.UI;

namespace velvaNex.Base.ProjectBase.Utility.Web
{
    /// <summary>
    /// 類別：Web Page所屬控制項資料繫結
    /// </summary>
    /// <CreateDate>2012/01/29</CreateDate>   
    public class DataBinding : IDataBinding
    {
        // Class DataBinding 實體物件
        private static DataBinding DataBindingUtility = null;

        private static object UtilityLock = typeof(DataBinding);

        /// <summary>
        /// 建構式：取得Class DataBinding 實體物件
        /// </summary>
        /// <CreateDate>2011/10/18</CreateDate>
        /// <ModifyDate>2011/10/18</ModifyDate>
        private DataBinding() { }

        /// <summary>
        /// 取得Class DataBinding 實體物件
        /// </summary>
        /// <returns>Class DataBinding 實體物件</returns>
        /// <CreateDate>2011/10/18</CreateDate>
        /// <ModifyDate>2011/10/18</ModifyDate>
        public static DataBinding GetInstance()
        {
            lock (UtilityLock)
            {
                if (DataBindingUtility == null)
                    DataBindingUtility = new DataBinding();

                return DataBindingUtility;
            }
        }
        #region 實作WebPage DropDownList的資料繫結

        /// <summary>
        /// 實作WebPage DropDownList的資料繫結
        /// </summary>
        /// <param name="paramDropDownList">目標DropDownList(Call by Reference)</param>
        /// <param name="paramDataSource">資料來源</param>
        /// <param name="paramDisplayMember">顯示用的資料庫欄位名稱</param>
        /// <param name="paramValueMember">顯示用的資料值</param>
        /// <CreateDate>2011/10/17</CreateDate>
        /// <ModifyDate>2011/10/17</ModifyDate> 
        public void BindDropDownList(ref DropDownList paramDropDownList, DataTable paramDataSource, string paramDisplayMember, string paramValueMember)
        {
            // Every failed check throws the project's ExceptionNullReference, both for a null
            // table and for a missing column name.
            if (paramDataSource == null)
                throw new ExceptionNullReference("指定的資料來源不得為NULL");

            // DataTable.Copy duplicates both structure and rows. The control therefore binds to a
            // snapshot, and later edits to the caller's table do not show up in it.
            DataTable dtTemp = paramDataSource.Copy();

            // Column names are checked against the caller's table, which has the same columns as
            // the copy.
            if (!paramDataSource.Columns.Contains(paramDisplayMember))
                throw new ExceptionNullReference("指定的Display Member不在指定的資料來源中");

            if (!paramDataSource.Columns.Contains(paramValueMember))
                throw new ExceptionNullReference("指定的Value Member不在指定的資料來源中");

            // The old source is detached and the items are cleared, so the new bind starts from an
            // empty list.
            paramDropDownList.DataSource = null;
            paramDropDownList.Items.Clear();

            paramDropDownList.DataSource = dtTemp;
            paramDropDownList.DataTextField = paramDisplayMember;
            paramDropDownList.DataValueField = paramValueMember;
            // DataBind creates one item per row right away, with text from DataTextField and value
            // from DataValueField.
            paramDropDownList.DataBind();
        }

        /// <summary>
        /// 實作WebPage DropDownList的資料繫結
        /// </summary>
        /// <param name="paramDropDownList">目標DropDownList</param>
        /// <param name="paramDataSource">資料來源</param>
        /// <param name="paramDisplayMember">顯示用的資料庫欄位名稱</param>
        /// <CreateDate>2011/10/17</CreateDate>
        /// <ModifyDate>2011/10/17</ModifyDate>
        public void BindDropDownList(ref DropDownList paramDropDownList, DataTable paramDataSource, string paramDisplayMember)
        {
            // The same column supplies both text and value. With column "Name", each item shows
            // and posts back the same string.
            BindDropDownList(ref paramDropDownList, paramDataSource, paramDisplayMember, paramDisplayMember);
        }
        #endregion

        #region 實作WebPage ListBox的資料繫結
        /// <summary>
        /// 實作WebPage ListBox的資料繫結
        /// </summary>
        /// <param name="paramListBox">目標ListBox(Call by Reference)</param>
        /// <param name="paramDataSource">資料來源</param>
        /// <param name="paramDisplayMember">顯示用的資料庫欄位名稱</param>
        /// <param name="paramValueMember">顯示用的資料值</param>
        /// <CreateDate>2011/10/17</CreateDate>
        /// <ModifyDate>2011/10/17</ModifyDate>  
        public void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember)
        {
            if (paramDataSource == null)
                throw new ExceptionNullReference("指定的資料來源不得為NULL");

            // The ListBox path follows the same steps as BindDropDownList. It copies the table
            // first, checks both columns, then clears the control and binds it to the copy.
            DataTable dtTemp = paramDataSource.Copy();

            if (!paramDataSource.Columns.Contains(paramDisplayMember))
                throw new ExceptionNullReference("指定的Display Member不在指定的資料來源中");

            if (!paramDataSource.Columns.Contains(paramValueMember))
                throw new ExceptionNullReference("指定的Value Member不在指定的資料來源中");

            paramListBox.DataSource = null;
            // Clearing the items before assigning the copy leaves only rows from this table once
            // DataBind runs.
            paramListBox.Items.Clear();
            paramListBox.DataSource = dtTemp;
            paramListBox.DataTextField = paramDisplayMember;
            paramListBox.DataValueField = paramValueMember;
            paramListBox.DataBind();
        }

        /// <summary>
        /// 實作WebPage ListBox的資料繫結
        /// </summary>
        /// <param name="paramListBox">目標ListBox</param>
        /// <param name="paramDataSource">資料來源</param>
        /// <param name="paramDisplayMember">顯示用的資料庫欄位名稱</param>
        /// <CreateDate>2011/10/17</CreateDate>
        /// <ModifyDate>2011/10/17</ModifyDate>
        public void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember)
        {
            // As in the DropDownList overload, the single column is used for both text and value.
            BindListBox(ref paramListBox, paramDataSource, paramDisplayMember, paramDisplayMember);
        }
        #endregion
    }
}
