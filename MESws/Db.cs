/*
 * Wraps iMESSql calls. Query fills a DataTable, Scalar returns one value, and the Execute
 * overloads run statements, the array form in one transaction. Type and ConnectionString are read
 * from a new AppSettings on every access, and nothing is cached.
 */
using System.Collections.Generic;
using System.Data;
using velvaNex.DataBase;

namespace MESws
{
    /// <summary>The service's SQL through 017 iMESSql, on the database of Web.config (DatabaseType, ConnectionString, DatabasePassword).</summary>
    static class Db
    {
        static string Type => new velvaNex.Settings.AppSettings().GetDataBaseType();
        static string ConnectionString => new velvaNex.Settings.AppSettings().GetConnectionString(Type);

        public static DataTable Query(string sql, params clsDbParameter[] ps)
        {
            var dt = new DataTable();
            // Each call opens its own connection, and the finally closes it even when the query
            // throws, so no connection outlives the call.
            IDbConnection cn = iMESSql.CreateConnection(ConnectionString);
            try { iMESSql.ExecuteSQLQuery_Adapter(sql, dt, new List<clsDbParameter>(ps), cn); }
            finally { iMESSql.CloseConnection(cn); }
            return dt;
        }

        public static object Scalar(string sql, params clsDbParameter[] ps)
        {
            IDbConnection cn = iMESSql.CreateConnection(ConnectionString);
            try { return iMESSql.ExecuteSQLQuery_Scalar(sql, new List<clsDbParameter>(ps), cn); }
            finally { iMESSql.CloseConnection(cn); }
        }

        public static void Execute(string sql, params clsDbParameter[] ps)
        {
            // No connection is opened here: iMESSql is handed the database type and connection
            // string instead.
            iMESSql.ExecuteSQLNoneQuery_Parameter(Type, ConnectionString, sql, new List<clsDbParameter>(ps));
        }

        /// <summary>Several statements in one transaction.</summary>
        public static void Execute(string[] sqls, List<clsDbParameter>[] ps)
        {
            var col = new Microsoft.VisualBasic.Collection();
            // Statements are added in array order, and ps is passed in its own array order beside
            // them.
            foreach (string s in sqls) col.Add(s);
            iMESSql.ExecuteSQLNoneQuery_UPD_Parameter(Type, ConnectionString, col, new List<List<clsDbParameter>>(ps));
        }
    }
}
