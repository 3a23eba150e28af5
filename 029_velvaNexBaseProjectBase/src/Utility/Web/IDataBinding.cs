/*
 * Declares binding DataTable columns to ASP.NET DropDownList and ListBox controls, each with or
 * without a separate value member.
 */
namespace velvaNex.Base.ProjectBase.Utility.Web
{
    using System.Data;
    using System.Web.UI.WebControls;

    public interface IDataBinding
    {
        /// <summary>
        /// 將 DataTable 成員 Bind 到 DropDownList 內
        /// </summary>
        /// <param name="paramDropDownList"></param>
        /// <param name="paramDataSource"></param>
        /// <param name="paramDisplayMember"></param>
        /// <param name="paramValueMember"></param>
        void BindDropDownList(ref DropDownList paramDropDownList, DataTable paramDataSource, string paramDisplayMember, string paramValueMember);
        /// <summary>
        /// Overload without a value member, taking only the display column.
        /// </summary>
        void BindDropDownList(ref DropDownList paramDropDownList, DataTable paramDataSource, string paramDisplayMember);

        /// <summary>
        /// The same pair of overloads for ListBox, with the control passed by ref as for
        /// DropDownList.
        /// </summary>
        void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember, string paramValueMember);
        void BindListBox(ref ListBox paramListBox, DataTable paramDataSource, string paramDisplayMember);
    }
}
