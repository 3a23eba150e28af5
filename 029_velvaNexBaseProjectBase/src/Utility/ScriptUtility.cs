/*
 * Builds client-side JavaScript for ASP.NET pages. One method returns a showModalDialog call
 * string for a page path and size. The other registers a window.alert startup script on the page
 * through ScriptManager, and can also mark one control red and give it focus. The shorter
 * overloads only fill in defaults. The single shared instance has no instance fields.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI;
using System.Windows.Forms;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// 類別： 客戶端JavaScript語法工具類
    /// </summary>
    /// <createdate>2011/03/07</createdate>
    /// <modifydate>2011/03/07</modifydate>
    public class ScriptUtility
    {
        // Class ScriptUtility 實體物件
        private static ScriptUtility ClassInstance = null;

        private static object UtilityLock = typeof(ScheduleUtility);

        /// <summary>
        /// 建構式
        /// </summary>
        /// <createdate>2011/03/07</createdate>
        /// <modifydate>2011/03/07</modifydate>
        private ScriptUtility() { }

        /// <summary>
        /// 取得Class ScriptUtility 實體物件
        /// </summary>
        /// <createdate>2011/06/24</createdate>
        /// <ModifyDate>2011/06/24</ModifyDate>
        /// <returns>Class ScriptUtility 實體物件</returns>
        public static ScriptUtility GetInstance()
        {
            lock (UtilityLock)
            {
                if (ClassInstance == null)
                    ClassInstance = new ScriptUtility();

                return ClassInstance;
            }
        }

        #region PopUpWindow
        /// <summary>
        /// 建立預設大小(200*200)的開啟視窗Javascript語法
        /// </summary>
        /// <param name="paramPagePath">開啟網頁路徑</param>
        /// <returns>開啟視窗Javascript語法字串</returns>
        /// <createdate>2011/03/07</createdate>
        /// <modifydate>2011/03/07</modifydate>
        public string GeneratePopUpWindowJavaScript(string paramPagePath)
        {
            // The default size is 200 by 200 pixels.
            return GeneratePopUpWindowJavaScript(paramPagePath, 200, 200);
        }

        /// <summary>
        /// 建立使用者定義大小的開啟視窗Javascript語法
        /// </summary>
        /// <param name="paramPagePath">開啟網頁路徑</param>
        /// <param name="paramHeight">視窗高度</param>
        /// <param name="paramWidth">視窗寬度</param>
        /// <returns>開啟視窗Javascript語法字串</returns>
        /// <createdate>2011/03/07</createdate>
        /// <modifydate>2011/03/07</modifydate>
        public string GeneratePopUpWindowJavaScript(string paramPagePath, int paramHeight, int paramWidth)
        {
            // Height comes before width in both the parameters and the output. For example,
            // ("a.aspx", 300, 400) returns
            // window.showModalDialog('a.aspx',self,'dialogHeight=300px;
            // dialogWidth=400px;scrollbars=no;resizable=no');.
            return "window.showModalDialog('" + paramPagePath + "',self,'dialogHeight=" + paramHeight.ToString()
                + "px; dialogWidth=" + paramWidth.ToString() + "px;scrollbars=no;resizable=no');";
        }
        #endregion

        #region ShowMessageBox

        /// <summary>
        /// 彈出ShowMessageBox
        /// </summary>
        /// <param name="paramWebPage">Web page</param>
        /// <param name="paramMessage">Display message</param>
        /// <param name="paramControl">Control</param>
        /// <createdate>2011/03/07</createdate>
        /// <modifydate>2011/03/07</modifydate>
        public void ShowMessageBox(Page paramWebPage, string paramMessage, object paramControl)
        {
            //需要處理英文引號會誤判為Javascript字串結尾
            string sScript = " window.alert('" + paramMessage.Replace("\r", "").Replace("\n", "\\n").Replace("'", "\\'").Replace("\"", "\\'") + "');";

            // The message line above deletes carriage returns and turns line feeds into \n
            // escapes. It also turns both single and double quotes into \', so double quotes
            // appear as single quotes in the alert. The key is always "alert" on the page's type,
            // and ScriptManager keeps only the first registration per type and key in a request.
            // Any control passed in must be a WebControl or the cast throws.
            ScriptManager.RegisterStartupScript(paramWebPage, paramWebPage.GetType(), "alert", sScript, true);

            //設定焦點
            if (paramControl != null)
            {
                ((WebControl)paramControl).BackColor = System.Drawing.Color.Red;
                ((WebControl)paramControl).Focus();
            }
        }
        
        /// <summary>
        /// 彈出ShowMessageBox
        /// </summary>
        /// <param name="paramWebPage">Web page</param>
        /// <param name="paramMessage">Display message</param>
        /// <createdate>2011/03/07</createdate>
        /// <modifydate>2011/03/07</modifydate>
        public void ShowMessageBox(Page paramWebPage, string paramMessage)
        {
            // Passing null skips the red highlight and the focus change.
            ShowMessageBox(paramWebPage, paramMessage, null);
        }

        #endregion
    }
}
