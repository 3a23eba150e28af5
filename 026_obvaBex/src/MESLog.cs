/*
 * Wraps an NLog logger so callers can log with their own level enum and a string dictionary of
 * extra properties. The constructor resolves the named logger, keeps the text before the first dot
 * as a namespace tag, and can rebuild the connection string of every database target in the active
 * configuration from its host, user, database and a decoded password. Each WriteLog call builds
 * one event, maps the level, merges the caller and namespace into the properties and hands the
 * event to that logger.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.Linq;
using iMESLicxManager;
using System.Runtime.Remoting.Messaging;

namespace obvaBex
{
    /// <summary>
    /// Each member is converted one-to-one to the NLog level of the same name in WriteLog.
    /// </summary>
    public enum obvaBexLevel
    {
        Trace,
        Debug,
        Info,
        Warn,
        Error,
        Fatal,
    }

    public class MESLog
    {
        private NLog.Logger NLogger = null;
        /// <summary>
        /// Full logger name passed to NLog and stamped on every event; NameSpace holds only its
        /// first dot-separated segment.
        /// </summary>
        private string LoggerName = null;
        private string NameSpace = null;

        public MESLog(bool dbPwdDecode = true)
            : this("General", dbPwdDecode)
        { }

        public MESLog(string logger, bool dbPwdDecode = true)
        {
            // Null or empty names fall back to "General", which the parameterless constructor also
            // uses.
            if (string.IsNullOrEmpty(logger))
                logger = "General";
            var logProperties = logger.Split('.');
            // For "Orders.Import" this gives "Orders"; a name with no dot uses the whole name.
            NameSpace = logProperties[0];
            LoggerName = logger;
            NLogger = NLog.LogManager.GetLogger(logger);
            // All database targets in the factory's configuration are rewritten, not only ones
            // tied to this logger, so each new instance rebuilds them again.
            if (dbPwdDecode && NLogger.Factory != null && NLogger.Factory.Configuration != null)
            {
                foreach (var target in NLogger.Factory.Configuration.AllTargets.Where(t => t is NLog.Targets.DatabaseTarget))
                {
                    NLog.Targets.DatabaseTarget DBTarget = (NLog.Targets.DatabaseTarget)target;

                    clsDecoding Decoding = new clsDecoding();
                    string DBPwd = (DBTarget.DBPassword as NLog.Layouts.SimpleLayout)?.Text;
                    // If decoding throws, DBPwd keeps the raw layout text; if the password is not
                    // a SimpleLayout it stays null.
                    try { DBPwd = Decoding.PasswordDecoding((DBTarget.DBPassword as NLog.Layouts.SimpleLayout).Text); } catch { }


                    string ConnectionStringForTxt;
                    // Oracle providers get a string without Initial Catalog; any other provider
                    // also includes DBDatabase.
                    if (DBTarget.DBProvider.ToUpper().Contains("ORACLE"))
                        ConnectionStringForTxt = string.Format(
                                                                    @"Data Source = {0}; User ID = {1}; Password = {2}",
                                                                    DBTarget.DBHost,
                                                                    DBTarget.DBUserName,
                                                                    DBPwd
                                                                    );
                    else
                        ConnectionStringForTxt = string.Format(
                                                                    @"Data Source = {0}; Initial Catalog = {1}; User ID = {2}; Password = {3}",
                                                                    DBTarget.DBHost,
                                                                    DBTarget.DBDatabase,
                                                                    DBTarget.DBUserName,
                                                                    DBPwd
                                                                    );
                    DBTarget.ConnectionString = new NLog.Layouts.SimpleLayout(ConnectionStringForTxt);
                }
            }
        }

        public void WriteLog(string message, obvaBexLevel level, Exception e = null, string caller = "")
        {
            WriteLog(message, level, null, e, caller);
        }

        /// <summary>
        /// A properties dictionary supplied by the caller is changed in place: "caller" and
        /// "NameSpace" entries are added or overwritten.
        /// </summary>
        public void WriteLog(string message, obvaBexLevel level, Dictionary<string, string> properties, Exception e = null, string caller = "")
        {
            LogEventInfo LogEvent = new LogEventInfo
            {
                LoggerName = LoggerName,
                Message = message,
                Exception = e,
            };
            switch (level)
            {
                case obvaBexLevel.Trace:
                    LogEvent.Level = LogLevel.Trace;
                    break;
                case obvaBexLevel.Debug:
                    LogEvent.Level = LogLevel.Debug;
                    break;
                case obvaBexLevel.Info:
                    LogEvent.Level = LogLevel.Info;
                    break;
                case obvaBexLevel.Warn:
                    LogEvent.Level = LogLevel.Warn;
                    break;
                case obvaBexLevel.Error:
                    LogEvent.Level = LogLevel.Error;
                    break;
                case obvaBexLevel.Fatal:
                    LogEvent.Level = LogLevel.Fatal;
                    break;
            }
            if (properties == null)
                properties = new Dictionary<string, string>();
            // An empty caller adds no entry, so a "caller" value already in the dictionary
            // survives.
            if (!string.IsNullOrEmpty(caller))
                properties["caller"] = caller;

            properties["NameSpace"] = NameSpace;

            // Dictionary keys are unique and the event is new, so Add meets no duplicates here.
            foreach (var key in properties.Keys)
                LogEvent.Properties.Add(key, properties[key]);

            NLogger.Log(LogEvent);
        }
    }
}
