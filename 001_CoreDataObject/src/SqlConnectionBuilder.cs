/*
 * Supplies SQL Server client connection, data adapter and command objects through the
 * BaseConnectionBuilder abstraction, with "@" as its mark and "MSSQL" as its type tag.
 */
using System.Data;
using System.Data.SqlClient;

namespace Core.DataObject
{
	public class SqlConnectionBuilder : BaseConnectionBuilder
	{
		public SqlConnectionBuilder(string connectionString):base(connectionString)
		{
		}

		public override IDbConnection GetConnection()
		{
			// Each call creates a new, unopened connection from the stored string and replaces the
			// one held in the inherited field.
			connection = new SqlConnection(connectionString);
			return connection;
		}

		public override IDbDataAdapter GetDataAdapter()
		{
			dataAdapter = new SqlDataAdapter();
			return dataAdapter;
		}

		public override IDbCommand GetDbCommand()
		{
			command = new SqlCommand();
			return command;
		}

		public override string GetMark()
		{
			return "@";
		}

		public override string SQL_TYPE()
		{
			return "MSSQL";
		}
	}
}
