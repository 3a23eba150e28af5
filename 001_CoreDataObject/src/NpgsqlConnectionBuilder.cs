/*
 * Supplies Npgsql connection, data adapter and command objects through the BaseConnectionBuilder
 * abstraction, with "@" as its mark and "PGSQL" as its type tag.
 */
using System.Data;
using Npgsql;
namespace Core.DataObject
{
	public class NpgsqlConnectionBuilder : BaseConnectionBuilder
	{
		public NpgsqlConnectionBuilder(string connectionString):base(connectionString)
		{
		}

		public override IDbConnection GetConnection()
		{
			// Each call creates a new, unopened connection from the stored string and replaces the
			// one held in the inherited field.
			connection = new NpgsqlConnection(connectionString);
			return connection;
		}

		public override IDbDataAdapter GetDataAdapter()
		{
			dataAdapter = new NpgsqlDataAdapter();
			return dataAdapter;
		}

		public override IDbCommand GetDbCommand()
		{
			command = new NpgsqlCommand();
			return command;
		}

		public override string GetMark()
		{
			return "@";
		}

		public override string SQL_TYPE()
		{
			return "PGSQL";
		}
	}
}
