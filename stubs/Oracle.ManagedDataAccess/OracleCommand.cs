// Stand-in for Oracle.ManagedDataAccess.Client (Oracle's managed ODP.NET driver): OracleCommand, OracleDataAdapter
// and OracleDataReader with the members 017 velvaNexDataBase calls, run through Npgsql on PostgreSQL.
// Oracle behaviour kept: :name parameters (Npgsql reads them as they stand), array binding (ArrayBindCount: the
// statement runs once per element, the counts summed), statement-level rollback inside a transaction (a failed
// statement undoes only itself, through a savepoint), and column names in upper case as Oracle gives them for
// unquoted names. The only rewrite of the SQL is where PostgreSQL's SQL can't follow: seq.NEXTVAL, DELETE without
// FROM, and the (+) outer join of the two-table form the callers write.
using System;
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using Npgsql;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleCommand : DbCommand
    {
        private static readonly Regex NextVal = new Regex(@"\b([A-Za-z_][\w$#]*)\.NEXTVAL\b", RegexOptions.IgnoreCase);
        private static readonly Regex DeleteWithoutFrom = new Regex(@"^(\s*DELETE)(?>\s+)(?!FROM\b)", RegexOptions.IgnoreCase);
        private static readonly Regex OuterJoin = new Regex(
            @"\bFROM\s+(\w+)\s+(\w+)\s*,\s*(\w+)\s+(\w+)\s+WHERE\s+(\w+\.\w+)\s*=\s*(\w+\.\w+)\s*\(\+\)", RegexOptions.IgnoreCase);

        private readonly OracleParameterCollection _parameters = new OracleParameterCollection();
        private OracleConnection _connection;

        public OracleCommand() { }

        public OracleCommand(string commandText) { CommandText = commandText; }

        public OracleCommand(string commandText, OracleConnection connection)
        {
            CommandText = commandText;
            _connection = connection;
        }

        /// <summary>PostgreSQL returns LONG and LOB values whole; kept for the callers that set them.</summary>
        public int InitialLONGFetchSize { get; set; }
        public int InitialLOBFetchSize { get; set; }
        /// <summary>Number of elements each array-bound parameter holds; 0, or no parameter holding an array, runs the statement once.</summary>
        public int ArrayBindCount { get; set; }
        /// <summary>Parameters are matched to :name markers by name.</summary>
        public bool BindByName { get; set; }

        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        public new OracleParameterCollection Parameters => _parameters;
        protected override DbParameterCollection DbParameterCollection => _parameters;

        protected override DbConnection DbConnection
        {
            get => _connection;
            set => _connection = (OracleConnection)value;
        }

        protected override DbTransaction DbTransaction { get; set; }

        public override void Cancel() { }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() => new OracleParameter();

        internal static string ToPostgres(string sql)
        {
            if (string.IsNullOrEmpty(sql)) return sql;
            sql = NextVal.Replace(sql, "nextval('$1')");
            sql = DeleteWithoutFrom.Replace(sql, "$1 FROM ");
            sql = OuterJoin.Replace(sql, "FROM $1 $2 LEFT JOIN $3 $4 ON $5 = $6 WHERE 1=1");
            return sql;
        }

        private NpgsqlCommand Build(int element)
        {
            var command = new NpgsqlCommand(ToPostgres(CommandText), _connection.Inner);
            if (_connection.ActiveTransaction != null) command.Transaction = _connection.ActiveTransaction.Inner;
            command.CommandTimeout = CommandTimeout;
            command.CommandType = CommandType;
            foreach (OracleParameter parameter in _parameters)
                command.Parameters.Add(parameter.ToNpgsql(element));
            return command;
        }

        /// <summary>Runs one statement as Oracle does inside a transaction: on failure only that statement is undone.</summary>
        private T Statement<T>(Func<T> run, bool release = true)
        {
            OracleTransaction transaction = _connection.ActiveTransaction;
            if (transaction == null) return run();
            transaction.Inner.Save("ora_statement");
            try
            {
                T result = run();
                if (release) transaction.Inner.Release("ora_statement");
                return result;
            }
            catch
            {
                try { transaction.Inner.Rollback("ora_statement"); } catch { }
                throw;
            }
        }

        public override int ExecuteNonQuery()
        {
            return Statement(() =>
            {
                if (ArrayBindCount <= 0 || !_parameters.HasArrayValue)
                    using (NpgsqlCommand command = Build(-1)) return command.ExecuteNonQuery();
                int rows = 0;
                for (int element = 0; element < ArrayBindCount; element++)
                    using (NpgsqlCommand command = Build(element)) rows += command.ExecuteNonQuery();
                return rows;
            });
        }

        public override object ExecuteScalar()
        {
            return Statement(() =>
            {
                using (NpgsqlCommand command = Build(-1)) return command.ExecuteScalar();
            });
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            // The savepoint stays until the transaction ends: nothing else may run while the reader is open.
            return Statement(() => new OracleDataReader(Build(-1).ExecuteReader(behavior)), false);
        }
    }

    public sealed class OracleDataAdapter : DbDataAdapter
    {
        public OracleDataAdapter(OracleCommand selectCommand) { SelectCommand = selectCommand; }
    }

    /// <summary>The Npgsql reader, with column names in upper case as Oracle reports unquoted names.</summary>
    public sealed class OracleDataReader : DbDataReader
    {
        private readonly NpgsqlDataReader _inner;

        internal OracleDataReader(NpgsqlDataReader inner) { _inner = inner; }

        public override string GetName(int ordinal) => _inner.GetName(ordinal).ToUpperInvariant();
        public override int GetOrdinal(string name) => _inner.GetOrdinal(name);

        public override DataTable GetSchemaTable()
        {
            DataTable table = _inner.GetSchemaTable();
            if (table != null)
                foreach (DataRow row in table.Rows)
                    row["ColumnName"] = Convert.ToString(row["ColumnName"]).ToUpperInvariant();
            return table;
        }

        public override object this[int ordinal] => _inner[ordinal];
        public override object this[string name] => _inner[name];
        public override int Depth => _inner.Depth;
        public override int FieldCount => _inner.FieldCount;
        public override bool HasRows => _inner.HasRows;
        public override bool IsClosed => _inner.IsClosed;
        public override int RecordsAffected => _inner.RecordsAffected;
        public override bool GetBoolean(int ordinal) => _inner.GetBoolean(ordinal);
        public override byte GetByte(int ordinal) => _inner.GetByte(ordinal);
        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) => _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length);
        public override char GetChar(int ordinal) => _inner.GetChar(ordinal);
        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) => _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length);
        public override string GetDataTypeName(int ordinal) => _inner.GetDataTypeName(ordinal);
        public override DateTime GetDateTime(int ordinal) => _inner.GetDateTime(ordinal);
        public override decimal GetDecimal(int ordinal) => _inner.GetDecimal(ordinal);
        public override double GetDouble(int ordinal) => _inner.GetDouble(ordinal);
        public override IEnumerator GetEnumerator() => new DbEnumerator(this, true);
        public override Type GetFieldType(int ordinal) => _inner.GetFieldType(ordinal);
        public override float GetFloat(int ordinal) => _inner.GetFloat(ordinal);
        public override Guid GetGuid(int ordinal) => _inner.GetGuid(ordinal);
        public override short GetInt16(int ordinal) => _inner.GetInt16(ordinal);
        public override int GetInt32(int ordinal) => _inner.GetInt32(ordinal);
        public override long GetInt64(int ordinal) => _inner.GetInt64(ordinal);
        public override string GetString(int ordinal) => _inner.GetString(ordinal);
        public override object GetValue(int ordinal) => _inner.GetValue(ordinal);
        public override int GetValues(object[] values) => _inner.GetValues(values);
        public override bool IsDBNull(int ordinal) => _inner.IsDBNull(ordinal);
        public override bool NextResult() => _inner.NextResult();
        public override bool Read() => _inner.Read();
        public override void Close() => _inner.Close();

        protected override void Dispose(bool disposing)
        {
            if (disposing) _inner.Dispose();
            base.Dispose(disposing);
        }
    }
}
