/*
 * Supplies ODBC connection, data adapter and command objects through the BaseConnectionBuilder
 * abstraction, with "@" as its mark and "ODBC" as its type tag.
 */
using System.Data;
using System.Data.Odbc;

namespace Core.DataObject
{
	public class OdbcConnectionBuilder : BaseConnectionBuilder
	{
		public OdbcConnectionBuilder(string paramConnectionString):base(paramConnectionString)
		{
		}

		public override IDbConnection GetConnection()
		{
			// Each call creates a new, unopened connection from the stored string and replaces the
			// one held in the inherited field.
			connection = new OdbcConnection(connectionString);
			return connection;
		}

		public override IDbDataAdapter GetDataAdapter()
		{
			dataAdapter = new OdbcDataAdapter();
			return dataAdapter;
		}

		public override IDbCommand GetDbCommand()
		{
			command = new OdbcCommand();
			return command;
		}

		public override string GetMark()
		{
			return "@";
		}

		public override string SQL_TYPE()
		{
			return "ODBC";
		}
	}
}
