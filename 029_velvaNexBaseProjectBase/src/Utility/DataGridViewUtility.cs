/*
 * A singleton that supplies one shared DataGridView cell style. Its background colour comes from
 * the SYS_GridBackColor entry of the PGSQL configuration and falls back to white.
 * GetGridViewCellStyle updates and returns the same DataGridViewCellStyle object on every call, so
 * every grid given it shares that one style instance.
 */
using System;
using System.Windows.Forms;
using velvaNex.Base.ProjectBase.ProjectConfig.PGSQL;
using velvaNex.Base.ProjectBase.ProjectException.PGSQL;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// 功能类：操作gridview共用
    /// </summary>
    public class DataGridViewUtility : IDataGridViewUtility
    {
        #region Field
        private static DataGridViewUtility UtilityInstance = null;
        private DataGridViewCellStyle GridStylePublic = new DataGridViewCellStyle();
        private static object UtilityLock = typeof(DataGridViewUtility);
        #endregion

        #region Constructor
        private DataGridViewUtility()
        {
            
        }
        #endregion

        #region Public Function
        public static DataGridViewUtility GetInstance()
        {
            // Every call takes the lock, and the instance is created on the first call only.
            lock (UtilityLock)
            {
                if (UtilityInstance == null)
                {
                    UtilityInstance = new DataGridViewUtility();
                }
                return UtilityInstance;
            }
        }
        #endregion
        /// <summary>
        /// 取得表格顏色
        /// </summary>
        /// <returns></returns>
        public System.Drawing.Color GetGridBackColor()
        {
            string[] strColor = null;
            System.Drawing.Color rColor = System.Drawing.Color.White;
            string str = "";
            try
            {
                ProjectConfig.PGSQL.DBConfig.GetInstance().GetConfigurationData();
                ProjectConfig.PGSQL.DBConfig.GetInstance().GetConfigurationData();
                // The entry is expected as "R,G,B", e.g. "240,248,255". Parts beyond the third are
                // ignored.
                str = ProjectConfig.PGSQL.DBConfig.GetInstance().GetContent("SYS_GridBackColor").ToString();
                strColor =str.Split(',');
                // Fewer than three parts, non-numeric text, or a value outside 0–255 throws. The
                // exception goes to ExceptionHandler, and if that returns, white is returned.
                rColor = System.Drawing.Color.FromArgb(int.Parse(strColor[0]), int.Parse(strColor[1]), int.Parse(strColor[2]));
            }
            catch (Exception ex)
            {
                ProjectException.PGSQL.ExceptionHandler.GetInstance().HandlerException(ex, this.GetType().FullName + @".GetGridBackColor");
            }

            return rColor;
        }
        /// <summary>
        /// 获取单元格样式
        /// </summary>
        /// <returns></returns>
        public DataGridViewCellStyle GetGridViewCellStyle()
        {
            // The configuration is re-read on every call, and the shared style object is changed
            // in place.
            GridStylePublic.BackColor = this.GetGridBackColor();

            return GridStylePublic;
        }
    }
}
