/*
 * Provides the shared base for the data objects, which carries a per-column range dictionary, a
 * rank number and an exception message, plus a business-logic base that passes error messages to
 * an optional handler or else throws. Range conditions live in one dictionary keyed by the
 * trimmed, upper-cased column name, and each add method replaces any earlier entry for that
 * column, so a column holds at most one range at a time. Base_BetweenCondition hands out that live
 * dictionary, and Clone copies shallowly, so a clone shares it.
 */
using Core.DataObject;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// Holds one range condition for a single column: the CDOBase add methods fill both values for
    /// a between range, only BeginValue for a lower bound, or only EndValue for an upper bound,
    /// leaving the other null.
    /// </summary>
    public class CDOBetweenCondition
    {
        public string ColumnName { get; set; }
        public Object BeginValue { get; set; }
        public Object EndValue { get; set; }
    }


    /// <summary>
    /// <para>說明/Description:</para>
    /// <para>物件資料存取類別底層：BusinessLogicBase</para>
    /// </summary>
    public class BusinessLogicBase : IBusinessLogicBase
    {
        /// <summary>
        /// 錯誤訊息處理元件。
        /// </summary>
        public Utility.IErrorHandler ErrorHandler { get; set; }
        /// <summary>
        /// 設定錯誤訊息。
        /// </summary>
        /// <param name="paramMessage">錯誤訊息。</param>
        /// <returns>若有關指定的ErrorHandler物件，則回傳該物件的執行結果。若無，則直接拋新的Exception出來。</returns>
        public Boolean SetErrorToErrorHandler(string paramMessage)
        {
            // blnIgnore starts false and is passed by ref so the handler can set it, and its final
            // value is returned; with no handler, an Exception carrying the message after a fixed
            // prefix and a newline is thrown instead.
            Boolean blnIgnore = false;
            if (ErrorHandler != null)
                ErrorHandler.HandleError(paramMessage, ref blnIgnore);
            else
                throw new Exception("操作發生錯誤，錯誤內容如下：" + "\n" + paramMessage);
            return blnIgnore;
        }
    }



    /// <summary>
    /// <para>說明/Description:</para>
    /// <para>物件資料存取類別底層：CDOBase</para>
    /// </summary>
    public class CDOBase
    {
        /// <summary>
        /// Keyed by the trimmed, upper-cased column name, so " sid" and "SID" share the key "SID";
        /// the caller's original spelling is kept in each entry's ColumnName.
        /// </summary>
        Dictionary<string, CDOBetweenCondition> BetweenConditionList = new Dictionary<string, CDOBetweenCondition>();

        /// <summary>
        /// 取得或設定 Condition for Between。
        /// </summary>
        [CDOAttribute(ColumnName = "Base_BetweenCondition", DBType = System.Data.SqlDbType.VarChar, DBColumn = false)]
        public Dictionary<string, CDOBetweenCondition> Base_BetweenCondition
        {
            get { return BetweenConditionList; }
        }
        /// <summary>
        /// 取得或設定 Ranking Number。
        /// </summary>
        [CDOAttribute(ColumnName = "Base_RankNumber", DBType = System.Data.SqlDbType.BigInt, DBColumn = false)]
        public long? Base_RankNumber { get; set; }
        /// <summary>
        /// 取得或設定 異常訊息。
        /// </summary>
        [CDOAttribute(ColumnName = "Base_Exception", DBType = System.Data.SqlDbType.VarChar, DBColumn = false)]
        public string Base_Exception { get; set; }


        /// <summary>
        /// A null column name throws at Trim before anything changes. Remove then Add replaces an
        /// earlier entry on the same key, so Base_AddConditionByMoreThen("qty", 5) followed by
        /// Base_AddConditionByUnderThen("QTY", 9) leaves one entry with BeginValue null and
        /// EndValue 9.
        /// </summary>
        public void Base_AddConditionByBetween(string paramColumnName, object paramBeginValue, object paramEndValue)
        {
            if (BetweenConditionList == null)
                BetweenConditionList = new Dictionary<string, CDOBetweenCondition>();
            if (BetweenConditionList.ContainsKey(paramColumnName.Trim().ToUpper()))
                BetweenConditionList.Remove(paramColumnName.Trim().ToUpper());
            BetweenConditionList.Add(paramColumnName.Trim().ToUpper(),
                new CDOBetweenCondition()
                {
                    ColumnName = paramColumnName,
                    BeginValue = paramBeginValue,
                    EndValue = paramEndValue
                });
        }
        public void Base_AddConditionByMoreThen(string paramColumnName, object paramCompareValue)
        {
            if (BetweenConditionList == null)
                BetweenConditionList = new Dictionary<string, CDOBetweenCondition>();
            if (BetweenConditionList.ContainsKey(paramColumnName.Trim().ToUpper()))
                BetweenConditionList.Remove(paramColumnName.Trim().ToUpper());
            BetweenConditionList.Add(paramColumnName.Trim().ToUpper(),
                new CDOBetweenCondition()
                {
                    ColumnName = paramColumnName,
                    BeginValue = paramCompareValue
                });
        }
        public void Base_AddConditionByUnderThen(string paramColumnName, object paramCompareValue)
        {
            if (BetweenConditionList == null)
                BetweenConditionList = new Dictionary<string, CDOBetweenCondition>();
            if (BetweenConditionList.ContainsKey(paramColumnName.Trim().ToUpper()))
                BetweenConditionList.Remove(paramColumnName.Trim().ToUpper());
            BetweenConditionList.Add(paramColumnName.Trim().ToUpper(),
                new CDOBetweenCondition()
                {
                    ColumnName = paramColumnName,
                    EndValue = paramCompareValue
                });
        }
        /// <summary>
        /// Empties the dictionary in place, so any reference obtained earlier from
        /// Base_BetweenCondition sees it empty too.
        /// </summary>
        public void Base_ClearBetweenCondition()
        {
            if (BetweenConditionList != null)
                BetweenConditionList.Clear();
        }
        /// <summary>
        /// MemberwiseClone copies field references, so the clone and the original share one
        /// condition dictionary and a condition added to either shows up in both.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }
    }
}
