namespace velvaNex.Base.ProjectBase.Utility.Windows
{
    using System.Data;
    using System.Windows.Forms;

    /// <summary>
    /// Windows Forms contract for binding a DataTable to list-style controls. Each overload without
    /// a value member takes only a display member.
    /// </summary>
    public interface IDataBinding
    {
        /// <summary>
        /// 將 DataTable 成員 Bind 到 ListBox 內
        /// </summary>
        /// <param name="paramListBox"></param>
        /// <param name="paramDataSource"></param>
        /// <param name="paramDisplayMember"></param>
        /// <param name="paramValueMember"></param>
        void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember);
        /// <summary>
        /// Overload that takes only a display member and no value member.
        /// </summary>
        void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember);

        /// <summary>
        /// 將 DataTable 成員 Bind 到 CheckedListBox 內
        /// </summary>
        /// <param name="paramListBox"></param>
        /// <param name="paramDataSource"></param>
        /// <param name="paramDisplayMember"></param>
        /// <param name="paramValueMember"></param>
        void BindCheckedListBox(ref CheckedListBox paramCheckedListBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember);
        /// <summary>
        /// Overload that takes only a display member and no value member.
        /// </summary>
        void BindCheckedListBox(ref CheckedListBox paramCheckedListBox, DataTable paramDataSource, string paramDisplayMember);

        /// <summary>
        /// 將 DataTable 成員 Bind 到 ComboBox 內
        /// </summary>
        /// <param name="paramListBox"></param>
        /// <param name="paramDataSource"></param>
        /// <param name="paramDisplayMember"></param>
        /// <param name="paramValueMember"></param>
        void BindComboBox(ref ComboBox paramComboBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember);
        /// <summary>
        /// Overload that takes only a display member and no value member.
        /// </summary>
        void BindComboBox(ref ComboBox paramComboBox, DataTable paramDataSource, string paramDisplayMember);

        /// <summary>
        /// 將 DataTable 成員 Bind 到 DataGridView 內
        /// </summary>
        /// <param name="paramListBox"></param>
        /// <param name="paramDataSource"></param>
        /// <param name="paramDisplayMember"></param>
        /// <param name="paramValueMember"></param>
        void BindDataGridViewComboBoxColumn(ref DataGridViewComboBoxColumn paramDataGridViewComboBoxColumn, DataTable paramDataSource, string paramDisplayMember, string paramValueMember);
        /// <summary>
        /// Overload that takes only a display member and no value member. The target is a grid
        /// column, not the grid itself.
        /// </summary>
        void BindDataGridViewComboBoxColumn(ref DataGridViewComboBoxColumn paramDataGridViewComboBoxColumn, DataTable paramDataSource, string paramDisplayMember);
    }
}
