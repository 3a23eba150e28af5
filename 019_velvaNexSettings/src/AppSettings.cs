/*
 * Reads every appSettings entry from the application configuration once, when an instance is
 * built, into a private dictionary, and answers typed lookups from that copy. String, boolean and
 * password readers share one pattern: a missing key or a missing dictionary gives null, false or
 * the "sa" fallback rather than an error. Connection-string getters for the main, report, ERP and
 * caller-keyed databases take the stored string and append ";Password=" plus a password decoded
 * from a separate key. Errors from the string readers are rethrown with the public getter's name
 * as a prefix.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using Microsoft.VisualBasic;
using iMESLicxManager;
using System.Runtime.CompilerServices;

namespace velvaNex.Settings
{
    public class AppSettings
    {
        /// <summary>
        /// Stays null when configuration loading fails, and every reader below checks for that, so
        /// a broken config makes the whole object behave as empty.
        /// </summary>
        Dictionary<string, object> _Setting = null;
        public AppSettings()
        {
            try
            {
                // DeserializeSetting already returns null on failure; this catch also keeps
                // construction from ever throwing.
                _Setting = DeserializeSetting();
            }
            catch (System.Exception) { } 
            
        }
        /// <summary>
        /// Returns the raw stored value, or null when the key is absent or no settings were loaded.
        /// </summary>
        public object this[string key]
        {
            get
            {
                if (_Setting != null && _Setting.ContainsKey(key))
                    return _Setting[key];
                else
                    return null;
            }
        }
        /// <summary>
        /// A null or empty key is answered false without consulting the dictionary.
        /// </summary>
        public bool Contains(string key)
        {
            if (string.IsNullOrEmpty(key) || _Setting == null)
                return false;
            else
                return _Setting.ContainsKey(key);
        }
        public String[] AllKeys()
        {
            if (_Setting != null)
                return _Setting.Keys.ToArray();
            else
                return new String[0];
        }
        /// <summary>
        /// Upper-cases the owner name; the null-conditional call keeps a missing key as null.
        /// </summary>
        public string GetDataBaseOwner()
        {
            var val = GetGeneralString("DatabaseOwner");
            return val?.ToUpper();
        }

        public string GetDataBaseType()
        {
            var val = GetGeneralString("DatabaseType");
            return val;
        }
        public string GetDBPassword()
        {
            var val = GetPasswordString("DatabasePassword");
            return val;
        }
        /// <summary>
        /// The default "Null" is a sentinel string, not a null reference, and means "use the
        /// configured DatabaseType".
        /// </summary>
        public string GetConnectionString(string strDataBaseType = "Null")
        {
            var val = GetConnectionStrString("ConnectionString", GetDataBaseType, GetDBPassword, strDataBaseType);
            return val;
        }

        public string GetReportDataBaseOwner()
        {
            var val = GetGeneralString("ReportDatabaseOwner");
            return val?.ToUpper();
        }
        public string GetReportDataBaseType()
        {
            var val = GetGeneralString("ReportDatabaseType");
            return val;
        }
        public string GetReportDBPassword()
        {
            var val = GetPasswordString("ReportDatabasePassword");
            return val;
        }
        public string GetReportConnectionString(string strDataBaseType = "Null")
        {
            var val = GetConnectionStrString("ReportConnectionString", GetReportDataBaseType, GetReportDBPassword, strDataBaseType);
            return val;
        }


        public string GetDataBaseOwner_ERP()
        {
            var val = GetGeneralString("ERPDatabaseOwner");
            return val?.ToUpper();
        }
        public string GetDataBaseType_ERP()
        {
            var val = GetGeneralString("ERPDatabaseType");
            return val;
        }
        public string GetDBPassword_ERP()
        {
            var val = GetPasswordString("ERPDatabasePassword");
            return val;
        }
        public string GetConnectionString_ERP(string strDataBaseType = "Null")
        {
            var val = GetConnectionStrString("ERPConnectionString", GetDataBaseType_ERP, GetDBPassword_ERP, strDataBaseType);
            return val;
        }

        public string GetDataBaseOwner_DY(string DatabaseOwnerKey)
        {
            var val = GetGeneralString(DatabaseOwnerKey);
            return val?.ToUpper();
        }
        public string GetDataBaseType_DY(string DatabaseTypeKey)
        {
            var val = GetGeneralString(DatabaseTypeKey);
            return val;
        }
        public string GetDBPassword_DY(string DatabasePasswordKey)
        {
            var val = GetPasswordString(DatabasePasswordKey);
            return val;
        }
        /// <summary>
        /// Unlike GetConnectionStrString, this always appends a password regardless of database
        /// type. If ConnectionStringKey is missing, constr is null and the result is just
        /// ";Password=..." because string concatenation treats null as empty.
        /// </summary>
        public string GetConnectionString_DY(string ConnectionStringKey, string PasswordKey )
        {
            string constr = null;
            try
            {
                constr = GetGeneralString(ConnectionStringKey);

                    string pwd = "sa";
                    try { pwd = GetPasswordString(PasswordKey); }
                    catch (System.Exception) { }
                    constr = constr + ";Password=" + pwd;
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("AppSettings.GetConnectionString_DY: " + ex.Message);
            }

            return constr;
        }
        public string GetMQType()
        {
            var val = GetGeneralString("MessageQueueType");
            return val;
        }

        /// <summary>
        /// Rebuilds a connection string without any segment containing "PROVIDER" or "CONNECTION
        /// RESET", matched case-insensitively anywhere in the segment. For example,
        /// "Provider=X;Data Source=D;User Id=u" becomes "Data Source=D;User Id=u;". Each kept
        /// segment gets a trailing ';', so an input ending in ';' yields an empty last segment and
        /// the output ends in ";;". A null input throws, and the error is rewrapped with this
        /// method's name.
        /// </summary>
        public static string GetConnectionString_LOB(string ConnectionString)
        {
            try
            {
                string sWorkString = string.Empty;
                string[] arrWorkString = ConnectionString.ToString().Split(';');
                for (int i = 0; i <= arrWorkString.Length - 1; ++i)
                {
                    if (Strings.InStr(arrWorkString[i].ToUpper(), "PROVIDER", CompareMethod.Text) > 0)
                    {
                        continue;
                    }
                    else if (Strings.InStr(arrWorkString[i].ToUpper(), "CONNECTION RESET", CompareMethod.Text) > 0)
                    {
                        continue;
                    }

                    sWorkString = sWorkString + arrWorkString[i] + @";";
                }

                return sWorkString;
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("AppSettings.GetConnectionString_LOB: " + ex.Message);
            }

        }

        /// <summary>
        /// Boolean settings go through bool.TryParse, so only "true" or "false" (in any case)
        /// count; any other text gives false.
        /// </summary>
        public bool GetSupportLongType()
        {
            return GetGeneralBool("SupportLongType");
        }

        public bool GetSplit1to1()
        {
            return GetGeneralBool("Split1to1");
        }
        public bool GetTransactionLog()
        {
            return GetGeneralBool("TransactionLog");
        }
        public bool GetQuerySQLTuning()
        {
            return GetGeneralBool("QuerySQLTuning");
        }

        /// <summary>
        /// The CallerMemberName argument becomes the public getter's name, so an error reads like
        /// "AppSettings.GetDataBaseType: ...". A stored null value makes ToString throw, and that
        /// exception is rewrapped here.
        /// </summary>
        string GetGeneralString(string key, [CallerMemberName] string memberName = "")
        {
            string rlt = null;
            try
            {
                if(_Setting != null && _Setting.ContainsKey(key))
                    rlt = _Setting[key].ToString();
            }
            catch (System.Exception ex)
            {
                throw new System.Exception("AppSettings." + memberName + ": " + ex.Message);
            }

            return rlt;
        }
        /// <summary>
        /// Never throws: a missing key, an empty decoded result or any decoding exception all
        /// produce "sa".
        /// </summary>
        string GetPasswordString(string key)
        {
            string rlt = null;
            try
            {
                var decode = new clsDecoding();
                if (_Setting != null && _Setting.ContainsKey(key))
                    rlt = decode.PasswordDecoding(_Setting[key].ToString());
                if (string.IsNullOrEmpty(rlt))
                    rlt = "sa";
            }
            catch (System.Exception)
            {
                rlt = "sa";
            }
            return rlt;
        }
        /// <summary>
        /// The delegates let each database family supply its own type and password readers. For
        /// example, stored "Data Source=D;User Id=u", a type of "oracle" and an empty decoded
        /// password give "Data Source=D;User Id=u;Password=sa". For "msaccess" the stored string is
        /// returned unchanged, and that comparison is case-sensitive.
        /// </summary>
        string GetConnectionStrString(string key, Func<string> getDbType, Func<string> getPwd, string strDataBaseType = "Null", [CallerMemberName] string memberName = "")
        {
            string rlt = null;
            try
            {
                if(_Setting != null && _Setting.ContainsKey(key))
                    rlt = _Setting[key].ToString();
                // The type is looked up only when the caller kept the sentinel, so an explicit
                // type skips the configured one.
                if (strDataBaseType == "Null")
                    strDataBaseType = getDbType();
                if (strDataBaseType != "msaccess")
                    rlt = rlt + ";Password=" + getPwd();
            }
            catch(System.Exception ex)
            {
                throw new System.Exception("AppSettings." + memberName +": "+ex.Message);
            }

            return rlt;
        }

        bool GetGeneralBool(string key)
        {
            bool rlt = false;
            try
            {
                if(_Setting != null && _Setting.ContainsKey(key))
                    bool.TryParse(_Setting[key].ToString(), out rlt);
            }
            catch(System.Exception)
            {

            }
            return rlt;
        }

        /// <summary>
        /// Copies each key and value of ConfigurationManager.AppSettings into a new dictionary. Any
        /// exception while reading configuration returns null instead of a partial dictionary.
        /// </summary>
        static Dictionary<string, object> DeserializeSetting()
        {
            Dictionary<string, object> result = new Dictionary<string, object>();
            try
            {
                foreach(var key in System.Configuration.ConfigurationManager.AppSettings.AllKeys)
                {
                    result[key] = System.Configuration.ConfigurationManager.AppSettings.Get(key);
                }
                return result;
            }
            catch(Exception)
            {
                return null;
            }
        }
    }
}
