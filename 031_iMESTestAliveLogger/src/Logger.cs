/*
 * Writes a periodic heartbeat to a daily text log. A timer fires every few minutes, and each tick
 * records success unless LogExceptionMessages stored a message since the last tick. In that case
 * it records fail with the message, then clears it. After each write, log files created more than
 * 30 days ago are removed.
 */
using System;
using System.IO;
using System.Timers;

namespace iMESTestAliveLogger
{
    public class Logger
    {
        enum SystemStatus
        {
            success,
            fail
        }
        internal Timer TimerWriteLog;
        string strExceptionMsg = "";
        /// <summary>
        /// The interval is in minutes, and values below 1 are raised to 1. For example, 5 gives 5 *
        /// 60 * 1000 = 300000 ms between ticks.
        /// </summary>
        public Logger(int TimeInterval)
        {
            if (TimeInterval < 1)
                TimeInterval = 1;
            TimerWriteLog = new Timer();
            TimerWriteLog.Enabled = true;
            TimerWriteLog.Interval = TimeInterval * 60 * 1000d;
            TimerWriteLog.Elapsed += new System.Timers.ElapsedEventHandler(TimerWriteLog_Elapsed);
        }
        /// <summary>
        /// Record last exception message.
        /// </summary>
        /// <param name="ExceptionMsg"></param>
        public void LogExceptionMessages(string ExceptionMsg)
        {
            // Only the latest message is kept, so a later call overwrites an earlier one before
            // the next tick.
            strExceptionMsg = ExceptionMsg;
        }
        private void TimerWriteLog_Elapsed(object sender, ElapsedEventArgs e)
        {
            // An empty string counts as no error, so passing "" clears a pending failure.
            if (string.IsNullOrEmpty(strExceptionMsg))
            {
                Log(SystemStatus.success);
            }
            else
            {
                Log(SystemStatus.fail);
            }
        }
        private void Log(SystemStatus status)
        {
            try
            {
                string LogDirectory = AppDomain.CurrentDomain.BaseDirectory + @"\Logs\Sys_State";
                if (!Directory.Exists(LogDirectory))
                    Directory.CreateDirectory(LogDirectory);
                // There is one file per local calendar day, so ticks after midnight go to a new
                // file.
                string LogFileName = Path.Combine(LogDirectory, string.Format("Sys_State_{0:yyyy-MM-dd}.txt", DateTime.Now));
                if (!File.Exists(LogFileName))
                    File.Create(LogFileName).Dispose();//note: the opened FileStream must be released
                using (StreamWriter TW = File.AppendText(LogFileName))
                {
                    if (status == SystemStatus.success)
                        TW.WriteLine(string.Format("{0: yyyy-MM-dd HH:mm:ss} | System Status: success", DateTime.Now));
                    if(status == SystemStatus.fail)
                    {
                        TW.WriteLine(string.Format("{0: yyyy-MM-dd HH:mm:ss} | System Status: fail | Exception:{1}", DateTime.Now, strExceptionMsg));
                        // Clearing here makes the next tick report success unless a new message
                        // arrives.
                        strExceptionMsg = "";
                    }
                }

                //Delete old files
                DeleteOldLogFiles(LogDirectory);

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        private void DeleteOldLogFiles(string logDirectory)
        {
            DirectoryInfo di = new DirectoryInfo(logDirectory);
            FileInfo[] fileInfos = di.GetFiles("Sys_State_*.txt");
            foreach (FileInfo fi in fileInfos)
            {
                // Age is judged by file creation time, not by the date in the file name.
                if (fi.CreationTime < DateTime.Now.AddDays(-30))//Delete files that 30 days ago.
                {
                    fi.Delete();
                }
            }
        }
    }
}
