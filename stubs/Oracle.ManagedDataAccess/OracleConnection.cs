// Stand-in for Oracle.ManagedDataAccess.Client (Oracle's managed ODP.NET driver): OracleConnection,
// OracleTransaction and OracleConnectionStringBuilder with the members 017 velvaNexDataBase calls. The driver is not
// served for net48 and no Oracle server runs here, so each connection is an Npgsql connection to PostgreSQL.
// The Oracle connection string is read as ODP.NET reads it (Data Source, User Id, Password) and turned into Npgsql's;
// the schema "oracle" of db/schema.sql (TO_DATE, NVL, DUAL, USER_OBJECTS, SYS_CONTEXT) goes on the search path
// after public and before pg_catalog, so the Oracle dialect of the given SQL finds its functions and views.
using System;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using Npgsql;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleConnection : DbConnection
    {
        private readonly NpgsqlConnection _inner = new NpgsqlConnection();
        private string _connectionString = "";

        public OracleConnection() { }

        public OracleConnection(string connectionString) { ConnectionString = connectionString; }

        internal NpgsqlConnection Inner => _inner;

        /// <summary>The transaction begun on this connection and not yet ended, if any.</summary>
        internal OracleTransaction ActiveTransaction { get; set; }

        public override string ConnectionString
        {
            get => _connectionString;
            set
            {
                _connectionString = value ?? "";
                _inner.ConnectionString = ToNpgsql(_connectionString);
            }
        }

        /// <summary>
        /// Data Source as EZConnect (host[:port]/service) or as a descriptor with HOST=, PORT=, SERVICE_NAME=;
        /// the service name is the PostgreSQL database. User Id and Password as they stand (the last one given wins).
        /// </summary>
        internal static string ToNpgsql(string oracle)
        {
            var source = new DbConnectionStringBuilder { ConnectionString = oracle };
            var target = new NpgsqlConnectionStringBuilder();
            foreach (string key in source.Keys)
            {
                string value = Convert.ToString(source[key]);
                switch (key.Replace(" ", "").ToLowerInvariant())
                {
                    case "datasource":
                        SetDataSource(target, value);
                        break;
                    case "userid":
                        target.Username = value;
                        break;
                    case "password":
                        target.Password = value;
                        break;
                }
            }
            target.SearchPath = "public,oracle,pg_catalog";
            return target.ConnectionString;
        }

        private static void SetDataSource(NpgsqlConnectionStringBuilder target, string dataSource)
        {
            if (dataSource.Contains("("))
            {
                Match host = Regex.Match(dataSource, @"HOST\s*=\s*([^)\s]+)", RegexOptions.IgnoreCase);
                Match port = Regex.Match(dataSource, @"PORT\s*=\s*(\d+)", RegexOptions.IgnoreCase);
                Match service = Regex.Match(dataSource, @"(?:SERVICE_NAME|SID)\s*=\s*([^)\s]+)", RegexOptions.IgnoreCase);
                if (host.Success) target.Host = host.Groups[1].Value;
                if (port.Success) target.Port = int.Parse(port.Groups[1].Value);
                if (service.Success) target.Database = service.Groups[1].Value;
                return;
            }
            Match ez = Regex.Match(dataSource.Trim(), @"^(?://)?([^:/]+)(?::(\d+))?(?:/([^:/]+))?");
            if (!ez.Success) throw new ArgumentException("Data Source not understood: " + dataSource);
            target.Host = ez.Groups[1].Value;
            if (ez.Groups[2].Success) target.Port = int.Parse(ez.Groups[2].Value);
            if (ez.Groups[3].Success) target.Database = ez.Groups[3].Value;
        }

        public override string Database => _inner.Database;
        public override string DataSource => _inner.DataSource;
        public override string ServerVersion => _inner.ServerVersion;
        public override ConnectionState State => _inner.State;

        public override void Open() => _inner.Open();

        public override void Close()
        {
            ActiveTransaction = null;
            _inner.Close();
        }

        public override void ChangeDatabase(string databaseName) => _inner.ChangeDatabase(databaseName);

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            ActiveTransaction = new OracleTransaction(this, _inner.BeginTransaction(
                isolationLevel == IsolationLevel.Unspecified ? IsolationLevel.ReadCommitted : isolationLevel));
            return ActiveTransaction;
        }

        protected override DbCommand CreateDbCommand() => new OracleCommand(null, this);

        protected override void Dispose(bool disposing)
        {
            if (disposing) _inner.Dispose();
            base.Dispose(disposing);
        }
    }

    public sealed class OracleTransaction : DbTransaction
    {
        private readonly OracleConnection _connection;

        internal OracleTransaction(OracleConnection connection, NpgsqlTransaction inner)
        {
            _connection = connection;
            Inner = inner;
        }

        internal NpgsqlTransaction Inner { get; }

        public override IsolationLevel IsolationLevel => Inner.IsolationLevel;
        protected override DbConnection DbConnection => _connection;

        public override void Commit()
        {
            End();
            Inner.Commit();
        }

        public override void Rollback()
        {
            End();
            Inner.Rollback();
        }

        private void End()
        {
            if (_connection.ActiveTransaction == this) _connection.ActiveTransaction = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { End(); Inner.Dispose(); }
            base.Dispose(disposing);
        }
    }

    public sealed class OracleConnectionStringBuilder : DbConnectionStringBuilder
    {
        public OracleConnectionStringBuilder() { }

        public OracleConnectionStringBuilder(string connectionString) { ConnectionString = connectionString; }
    }
}
