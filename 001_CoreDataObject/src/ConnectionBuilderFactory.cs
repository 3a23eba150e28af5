using System;
using System.Configuration;
using System.Xml;
using Core.DataObject.Exceptions;

namespace Core.DataObject
{
    /// <summary>
    /// Picks the connection builder for a database kind: MSSQL, ORACLE, OLEDB, ODBC or PGSQL
    /// (an empty provider or System.Data.SqlClient means MSSQL).
    /// </summary>
    public static class ConnectionBuilderFactory
    {
        /// <summary>
        /// The connectionStrings entry of that name; null or "" gives the first entry the
        /// application's own config declares.
        /// </summary>
        public static ConnectionStringSettings GetConnectionSettings(string paramName)
        {
            ConnectionStringSettings setting = null;
            if (string.IsNullOrEmpty(paramName))
            {
                foreach (ConnectionStringSettings item in ConfigurationManager.ConnectionStrings)
                {
                    if (item.ElementInformation.IsPresent) { setting = item; break; }
                }
            }
            else
            {
                setting = ConfigurationManager.ConnectionStrings[paramName];
            }
            if (setting == null) throw new ConfigurationErrorsException("connectionStrings entry not found: " + paramName);
            // A copy, so the callers' changes (FILE provider, ModifyConnectionSeting) do not
            // touch the read-only config entry.
            return new ConnectionStringSettings(setting.Name, setting.ConnectionString, setting.ProviderName);
        }

        public static IConnectionBuilder CreateConnectionBuilder(ConnectionStringSettings paramSetting)
        {
            return CreateConnectionBuilder(paramSetting.ProviderName, paramSetting.ConnectionString);
        }

        public static IConnectionBuilder CreateConnectionBuilder(string paramDatabaseKind, string paramConnectionString)
        {
            switch ((paramDatabaseKind ?? "").Trim().ToUpper())
            {
                case "":
                case "SYSTEM.DATA.SQLCLIENT":
                case "MSSQL": return new SqlConnectionBuilder(paramConnectionString);
                case "ORACLE": return new OracleConnectionBuilder(paramConnectionString);
                case "OLEDB": return new OleDbConnectionBuilder(paramConnectionString);
                case "ODBC": return new OdbcConnectionBuilder(paramConnectionString);
                case "PGSQL": return new NpgsqlConnectionBuilder(paramConnectionString);
                default: throw new DatabaseNotSupportedException(paramDatabaseKind);
            }
        }

        /// <summary>
        /// An XML file holding a connectionStrings section (an app config file will do): its first
        /// entry is used.
        /// </summary>
        public static IConnectionBuilder CreateConnectionBuilder(string paramXmlPath)
        {
            XmlDocument document = new XmlDocument();
            document.Load(paramXmlPath);
            XmlElement entry = document.SelectSingleNode("//connectionStrings/add") as XmlElement;
            if (entry == null) throw new ConfigurationErrorsException("no connectionStrings entry in " + paramXmlPath);
            return CreateConnectionBuilder(entry.GetAttribute("providerName"), entry.GetAttribute("connectionString"));
        }
    }
}
