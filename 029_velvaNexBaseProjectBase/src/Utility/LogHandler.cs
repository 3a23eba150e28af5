/*
 * Formats timestamped log entries and appends them to hourly files. Data-link messages go through
 * PublicUtility.AppendTextToFile under the application startup folder, in a folder read from
 * ProjectConfig settings. Exception and process logs go through FileUtility.WriteFile under the
 * static LogPath. GetInstance hands out one shared instance and may overwrite LogPath from the
 * LogPath app setting or from its argument on each call, so the folder in effect is whatever the
 * last GetInstance call chose. Every file name ends in an hour stamp, so a new file starts each
 * hour.
 */
using System;
using System.Configuration;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;

using velvaNex.Base.ProjectBase.ProjectConfig;

namespace velvaNex.Base.ProjectBase.Utility
{
    public class LogHandler
    {
        private LogHandler() { }

        private static LogHandler LogHandlerTemp = null;
        /// <summary>
        /// The lock object is the LogHandler Type itself, so any other code that locks on
        /// typeof(LogHandler) also contends with GetInstance.
        /// </summary>
        private static object UtilityLock = typeof(LogHandler);


        /// <summary>
        /// The LogPath app setting wins over paramPath. An empty paramPath with no setting leaves
        /// LogPath as it was, starting from the C:\ default. This runs on every call, not only when
        /// the instance is first created.
        /// </summary>
        public static LogHandler GetInstance(string paramPath = "")
        {
            lock (UtilityLock)
            {
                if (LogHandlerTemp == null)
                    LogHandlerTemp = new LogHandler();

                // Counting matching keys tests whether the setting exists at all; a present but
                // empty LogPath value still replaces the current path.
                if (ConfigurationManager.AppSettings.AllKeys.Where(x => x == "LogPath").Count() > 0)
                    LogPath = System.Configuration.ConfigurationManager.AppSettings["LogPath"];
                else if (paramPath != "")
                    LogPath = paramPath;

                return LogHandlerTemp;
            }
        }

        public void HandleDataLink(string paramMessage)
        {
            HandleDataLink(paramMessage, null);
        }

        /// <summary>
        /// Writes one entry made of the timestamp, the thread name, " - ", the message, then the
        /// exception message and stack trace when one is given. An unnamed thread contributes
        /// nothing, because concatenating a null string adds no text.
        /// </summary>
        public void HandleDataLink(string paramMessage, Exception paramException)
        {
            StringBuilder SB = new StringBuilder();

            try
            {
                SB.Append(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss") + " " + Thread.CurrentThread.Name + " - ");
                SB.Append(paramMessage);
                if (paramException != null)
                    SB.Append("Exception：" + paramException.Message + "\r\n" + paramException.StackTrace);
                // The trailing CRLF keeps each appended entry on its own line, since
                // AppendTextToFile writes the text exactly as given.
                SB.Append("\r\n");

                //-->檔案附加
                PublicUtility.GetInstance().AppendTextToFile(Application.StartupPath + @"/" + GetFilePath("DataLinkMessage", MessageModel.Normal), SB.ToString());
            }
            finally
            {
                SB = null;
            }
        }

        public void HandleAbnormalDataLink(string paramMessage)
        {
            HandleAbnormalDataLink(paramMessage, null);
        }

        /// <summary>
        /// Uses the same entry format as HandleDataLink, but the file name prefix and the folder
        /// setting come from the Abnormal branch of GetFilePath.
        /// </summary>
        public void HandleAbnormalDataLink(string paramMessage, Exception paramException)
        {
            StringBuilder SB = new StringBuilder();

            try
            {
                SB.Append(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss") + " " + Thread.CurrentThread.Name + " - ");
                SB.Append(paramMessage);
                if (paramException != null)
                    SB.Append("Exception：" + paramException.Message + "\r\n" + paramException.StackTrace);
                SB.Append("\r\n");

                //-->檔案附加
                PublicUtility.GetInstance().AppendTextToFile(Application.StartupPath + @"/" + GetFilePath("AbnormalDataLinkMessage", MessageModel.Abnormal), SB.ToString());
            }
            finally
            {
                SB = null;
            }
        }

        /// <summary>
        /// Only one level of InnerException is written; exceptions nested deeper are not included.
        /// paramException must not be null, because its Message is read without a check.
        /// </summary>
        public void HandleExceptionLog(string paramLogHeader, Exception paramException)
        {
            StringBuilder SB = new StringBuilder();
            SB.Append("------------------------------Exception------------------------------↓" + Environment.NewLine);
            SB.Append(paramException.Message + "↓" + Environment.NewLine);
            SB.Append(paramException.StackTrace + "←" + Environment.NewLine);
            if (paramException.InnerException != null)
            {
                SB.Append("------------------------------Inner Exception------------------------------↓" + Environment.NewLine);
                SB.Append(paramException.InnerException.Message + "↓" + Environment.NewLine);
                SB.Append(paramException.InnerException.StackTrace + "←" + Environment.NewLine);
            }
            SB.Append("------------------------------END------------------------------↓" + Environment.NewLine);

            HandleExceptionLog(paramLogHeader, SB.ToString());
            SB = null;
        }

        /// <summary>
        /// The file is LogPath, then ExceptionLog_, then the hour stamp, joined with no separator,
        /// so LogPath must end in its own separator: the default C:\ gives
        /// C:\ExceptionLog_yyyy.MM.dd-HH.log. A null paramMessage writes nothing and prints
        /// nothing, header included.
        /// </summary>
        public void HandleExceptionLog(string paramLogHeader, string paramMessage)
        {
            StringBuilder POut = new StringBuilder();
            StringBuilder SB = new StringBuilder();

            POut.Append(LogPath + "ExceptionLog_" + DateTime.Now.ToString("yyyy.MM.dd-HH") + ".log");

            try
            {
                SB.Append("→");
                SB.Append(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss") + "-");
                SB.Append(paramLogHeader);
                SB.Append("↓" + Environment.NewLine);

                if (paramMessage != null)
                {
                    SB.Append(paramMessage + "←" + Environment.NewLine);
                    // The message is also echoed to the console, without the header or timestamp.
                    Console.WriteLine(paramMessage + "←");
                    FileUtility.GetInstance().WriteFile(POut.ToString(), SB.ToString());
                }
            }
            finally
            {
                POut = null;
                SB = null;
            }
        }

        /// <summary>
        /// paramAge supplies string.Format arguments. With no extra arguments it is an empty array
        /// rather than null, so paramMessage still goes through string.Format and any braces in it
        /// are read as format items.
        /// </summary>
        public void HandleProcessLog(string paramMessage, params object[] paramAge)
        {
            StringBuilder POut = new StringBuilder();
            StringBuilder SB = new StringBuilder();

            POut.Append(LogPath + "ProcessLog_" + DateTime.Now.ToString("yyyy.MM.dd-HH") + ".log");
            try
            {
                // Makes up to three attempts; a successful write, or a null message, breaks out
                // after the first.
                for (int i = 0; i <= 2; i++)
                {
                    try
                    {
                        if (paramMessage != null)
                        {
                            SB.Append("↓" + DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss") + "-ThreadId [" + Thread.CurrentThread.ManagedThreadId + "]：");

                            if (paramAge != null)
                                SB.Append(string.Format(paramMessage, paramAge));
                            else
                                SB.Append(paramMessage);

                            FileUtility.GetInstance().WriteFile(POut.ToString(), SB.ToString());
                        }
                        break;
                    }
                    catch (System.IO.FileNotFoundException Exception)
                    {
                        // A file-access failure waits 10 ms and retries. After the third failure
                        // the loop ends and the entry is dropped without any exception reaching
                        // the caller.
                        Thread.Sleep(10);
                    }
                    catch (System.IO.IOException Exception)
                    {
                        Thread.Sleep(10);
                    }
                    catch (UnauthorizedAccessException Exception)
                    {
                        Thread.Sleep(10);
                    }
                }
            }
            finally
            {
                POut = null;
                SB = null;
            }
        }

        /// <summary>
        /// Builds a path relative to the caller's base: the folder setting for the model, a "/"
        /// added unless it already ends in one, then the name, an underscore, the hour stamp and
        /// .log. Example: the setting Log/DataLink and the name DataLinkMessage during hour 14 give
        /// Log/DataLink/DataLinkMessage_yyyy.MM.dd-14.log.
        /// </summary>
        private string GetFilePath(string paramFileName, MessageModel paramMessageModel)
        {
            string RetrunValue = "";

            if (paramMessageModel == MessageModel.Normal)
                RetrunValue = ProjectConfig.Configuration.GetInstance().AppSettings("DataLinkMessageLogPath");
            else if (paramMessageModel == MessageModel.Abnormal)
                RetrunValue = ProjectConfig.Configuration.GetInstance().AppSettings("AbnormalDataLinkMessageLogPath");


            if (RetrunValue.Substring(RetrunValue.Length - 1) != "/")
                RetrunValue = RetrunValue + "/";

            RetrunValue = RetrunValue + paramFileName + "_";
            RetrunValue = RetrunValue + DateTime.Now.ToString("yyyy.MM.dd-HH") + ".log";

            return RetrunValue;
        }

        //做一個列舉...將錯誤的訊息或是正常的訊息的路徑分別記錄
        private enum MessageModel
        {
            Abnormal = 0,
            Normal = 1,
        }

        /// <summary>
        /// Public and static, so any code may reassign it, and GetInstance may replace it on each
        /// call.
        /// </summary>
        public static string LogPath = @"C:\";
    }
}
