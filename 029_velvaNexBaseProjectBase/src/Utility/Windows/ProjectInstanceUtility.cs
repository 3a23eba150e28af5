/*
 * Creates a form object by name at run time, looking the form type up in the assembly of a type
 * the caller supplies, and hands out one shared instance through GetInstance. The two-argument
 * GetFormInstance takes the namespace from the supplied type and forwards to the three-argument
 * one, which joins namespace and name, creates the object, and reports failures to
 * ExceptionHandler. Dispose empties the shared slot so the next GetInstance call builds a new
 * instance.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using velvaNex.Base.ProjectBase.ProjectException.PGSQL;


namespace velvaNex.Base.ProjectBase.Utility.Windows
{
    /// <summary>
    /// <para>說明/Description:</para>
    /// <para>專案動態程式載入的工具物件，提供依照畫面程式名稱動態載入該程式鏡像。</para>
    /// <para>功能/Function:</para>
    /// <para>　動態程式載入</para>
    /// </summary>
    public class ProjectInstanceUtility : IDisposable
    {
        /// <summary>
        /// 動態程式載入工具物件。
        /// </summary>
        private static ProjectInstanceUtility ProjectUtility = null;
        /// <summary>
        /// 執行緒鎖定物件。
        /// </summary>
        private static object UtilityLock = typeof(ProjectInstanceUtility);


        /// <summary>
        /// 取得Instance。
        /// </summary>
        /// <returns></returns>
        public static ProjectInstanceUtility GetInstance()
        {
            lock (UtilityLock)
            {
                if (ProjectUtility == null)
                    ProjectUtility = new ProjectInstanceUtility();
                return ProjectUtility;
            }
        }


        /// <summary>
        /// 建構子。
        /// </summary>
        private ProjectInstanceUtility()
        { }


        /// <summary>
        /// 取得指定畫面程式名稱的畫面物件。
        /// </summary>
        /// <param name="paramFormName">欲取得的畫面程式名稱。</param>
        /// <param name="paramInstance">專案內的型別，以其命名空間作為畫面程式的命名空間路徑。</param>
        /// <returns>指定畫面程式名稱的畫面物件。</returns>
        public Form GetFormInstance(string paramFormName, Type paramInstance)
        {
            // The form must live in the same namespace as paramInstance for this overload to find
            // it.
            return GetFormInstance(paramFormName, paramInstance.Namespace, paramInstance);
        }
        /// <summary>
        /// 取得指定畫面程式名稱的畫面物件。
        /// </summary>
        /// <param name="paramFormName">欲取得的畫面程式名稱。</param>
        /// <param name="paramNamespace">畫面程式的命名空間路徑。</param>
        /// <param name="paramInstance">專案內的型別，以其所在組件載入畫面程式。</param>
        /// <returns>指定畫面程式名稱的畫面物件。</returns>
        public Form GetFormInstance(string paramFormName, string paramNamespace, Type paramInstance)
        {
            Form frmResult = null;
            try
            {
                // The full type name is the namespace, a dot, then the form name; namespace
                // App.Forms and name FrmOrder give App.Forms.FrmOrder. Assembly.CreateInstance
                // uses the public parameterless constructor and returns null when no such type
                // exists in that one assembly.
                frmResult = (Form)paramInstance.Assembly.CreateInstance(paramNamespace + "." + paramFormName);
            }
            catch (Exception ex)
            {
                // A type that is not a Form, or a constructor that throws, ends up here; once the
                // handler returns, null is returned.
                ExceptionHandler.GetInstance().HandlerException(ex, this.GetType().FullName + ".GetFormInstance");
            }

            return frmResult;
        }

        /// <summary>
        /// 清除記憶體。
        /// </summary>
        private void Clear()
        {
        }
        /// <summary>
        /// 釋放物件記憶體。
        /// </summary>
        public void Dispose()
        {
            // Setting the static field to null makes the next GetInstance create a fresh instance.
            ProjectUtility.Clear();
            ProjectUtility = null;
        }
    }
}
