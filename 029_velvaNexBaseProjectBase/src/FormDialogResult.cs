namespace velvaNex.Base.ProjectBase
{
    using System.Windows.Forms.Design;

    /// <summary>
    /// The program's own dialog result, separate from the Windows Forms DialogResult.
    /// </summary>
    public enum FormDialogResult
    {
        /// <summary>
        /// 確定
        /// </summary>
        OK,
        /// <summary>
        /// 取消
        /// </summary>
        Cancel,
        /// <summary>
        /// Yes
        /// </summary>
        Yes,
        /// <summary>
        /// No
        /// </summary>
        No,
    }
}
