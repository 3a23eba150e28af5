/*
 * Writes operation log entries: each call inserts a tb_system_event_log row when the
 * SAVE_EVENT_LOG app setting allows it, and then prints a line to the console. One shared instance
 * is handed out by GetInstance, and the Form overload only unpacks the form's Name and Text before
 * calling the string overload.
 */
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.ProjectException;
using System;
using System.Configuration;
using System.Threading;
using System.Windows.Forms;


namespace velvaNex.Base.ProjectBase.EventLog.PGSQL
{
    /// <summary>
    /// <para>說明/Description:</para>
    /// <para>操作紀錄工具物件</para>
    /// <para>功能/Function:</para>
    /// <para>　1. 操作紀錄 - 寫入紀錄</para>
    /// </summary>
    public class EventLogUtility : IEventLogUtility
    {
        /// <summary>
        /// 操作紀錄工具物件。
        /// </summary>
        private static EventLogUtility UtilityObject = null;
        /// <summary>
        /// 執行緒鎖定物件。
        /// </summary>
        private static object UtilityLock = typeof(EventLogUtility);


        /// <summary>
        /// 取得Instance。
        /// </summary>
        /// <returns></returns>
        public static EventLogUtility GetInstance()
        {
            // The lock makes the null check and the creation one step, so concurrent first calls
            // get the same instance.
            lock (UtilityLock)
            {
                if (UtilityObject == null)
                    UtilityObject = new EventLogUtility();
                return UtilityObject;
            }
        }


        /// <summary>
        /// 建構子。
        /// </summary>
        private EventLogUtility()
        { }


        /// <summary>
        /// 將特定事件紀錄存於後端資料庫中。
        /// </summary>
        /// <param name="paramForm">紀錄的來源畫面。</param>
        /// <param name="paramLogDesc">欲寫入的Event Log紀錄描述。</param>
        /// <param name="paramLogLevel">欲寫入的Event Log紀錄層級。</param>
        /// <param name="paramModifier">改變資料內容的使用者。</param>
        public void SaveEventLog(Form paramForm, string paramLogDesc, LogLevelMode paramLogLevel,
            string paramModifier)
        {
            // paramForm must not be null, as Name and Text are read from it directly.
            this.SaveEventLog(paramForm.Name, paramForm.Text, paramLogDesc, paramLogLevel, paramModifier);
        }
        /// <summary>
        /// 將特定事件紀錄存於後端資料庫中。
        /// </summary>
        /// <param name="paramFormName">紀錄發生的畫面名稱。</param>
        /// <param name="paramFormText">紀錄發生的畫面標題或文字。</param>
        /// <param name="paramLogDesc">欲寫入的Event Log紀錄描述。</param>
        /// <param name="paramLogLevel">欲寫入的Event Log紀錄層級。</param>
        /// <param name="paramModifier">改變資料內容的使用者。</param>
        public void SaveEventLog(string paramFormName, string paramFormText, string paramLogDesc, LogLevelMode paramLogLevel,
              string paramModifier)
        {
            // Only the exact, case-sensitive value "Y" enables the database write; an absent key
            // reads as null and skips it. A new DAO is built for every write, and insert_datetime
            // is left unset on the row object.
            if (ConfigurationManager.AppSettings["SAVE_EVENT_LOG"] == "Y")
            {
                DAOtb_system_event_log DAO_tb_system_event_log = new DAOtb_system_event_log();
                DAO_tb_system_event_log.Add(new CDOtb_system_event_log()
                {
                    form_name = paramFormName, form_text = paramFormText, log_desc = paramLogDesc, log_level = (int)paramLogLevel,
                    insert_man = paramModifier
                });
            }
            // Runs whether or not a row was saved, unless the insert threw first, printing the
            // local time as yyyy.MM.dd HH:mm:ss, the managed thread id, the level name and the
            // description, joined by dashes and "::".
            Console.WriteLine("{0}-{1}-{2}::{3}", DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss"), Thread.CurrentThread.ManagedThreadId,
                    paramLogLevel.ToString(), paramLogDesc);
        }
    }
}
