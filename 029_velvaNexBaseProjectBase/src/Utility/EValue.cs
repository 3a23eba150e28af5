/*
 * Evaluates a formula string as a VBScript expression and returns the result as a double. EVal
 * calls InitiationScriptControl to create one shared Script Control COM object on first use, then
 * resets it and evaluates the formula. Blank input gives 0, and so does any evaluation or parsing
 * failure.
 */
using System;
using MSScriptControl;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// EValue-求值(擴展方法)
    /// </summary>
    public static class EValue
    {

        #region 屬性
        /// <summary>
        /// 設置Com元件-公式運算控制元件
        /// </summary>
        private static ScriptControlClass ScriptControl = null;
        #endregion

        #region 公開方法
        /// <summary>
        /// 對字串進行求值
        /// </summary>
        /// <param name="paramFormula"></param>
        /// <returns></returns>
        public static double EVal(this string paramFormula) {

            double Result = 0;

            // A null string throws here, because Trim runs before any check. A blank or
            // whitespace-only formula returns 0 without touching the COM object.
            if (paramFormula.Trim() == "") return 0;

            InitiationScriptControl();

            ScriptControl.Reset();

            try
            {
                // For example "1+2*3" evaluates to 7, whose text parses to 7.0. A result that is
                // not numeric text makes double.Parse throw, and the catch below turns that into
                // 0.
                Result = double.Parse(ScriptControl.Eval(paramFormula).ToString());
            }
            catch (Exception)
            {
                Result = 0;
            }

            return Result;
        }
        #endregion

        #region 私有方法
        /// <summary>
        /// 檢查是否已經初始化ScriptControl並執行相關初始化動作
        /// </summary>
        private static void InitiationScriptControl()
        {
            if (ScriptControl == null)
            {
                ScriptControl = new ScriptControlClass();
                ScriptControl.Language = "VBScript";
                // AllowUI false keeps the control from showing any dialogs.
                ScriptControl.AllowUI = false;
            }
        }
        #endregion
    }
}
