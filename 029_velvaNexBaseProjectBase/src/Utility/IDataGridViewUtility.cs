namespace velvaNex.Base.ProjectBase.Utility
{
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Supplies grid colours and cell style from the configuration file.
    /// </summary>
    public interface IDataGridViewUtility
    {
        /// <summary>
        /// 取得 DataGridView 設定檔定義的背景顏色
        /// </summary>
        /// <returns></returns>
        Color GetGridBackColor();
        /// <summary>
        /// 取得 DataGridView 設定檔定義的背景色彩設定樣式(非奇偶列各別設定)
        /// </summary>
        /// <returns></returns>
        DataGridViewCellStyle GetGridViewCellStyle();
    }
}
