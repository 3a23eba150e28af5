/*
 * Builder for System.Data.OracleClient: each factory call creates a new OracleConnection,
 * OracleDataAdapter or OracleCommand, overwrites the matching inherited field and returns it; the
 * marker is ":" and the type label "ORACLE".
 */
using System;
using System.Data;
using System.Data.OracleClient;


namespace Core.DataObject
{
    /// <summary> OracleConnectionBuilder </summary>
    public class OracleConnectionBuilder : BaseConnectionBuilder
    {
        public OracleConnectionBuilder(String paramConnectionString)
            : base(paramConnectionString)
        {

        }

        public override IDbConnection GetConnection()
        {
            connection = new OracleConnection(connectionString);

            return connection;
        }

        public override IDbDataAdapter GetDataAdapter()
        {
            dataAdapter = new OracleDataAdapter();

            return dataAdapter;
        }

        /// <summary>
        /// The command has no connection or text; the caller sets both before executing.
        /// </summary>
        public override IDbCommand GetDbCommand()
        {
            command = new OracleCommand();

            return command;
        }

        public override string GetMark()
        {
            return ":";
        }

        public override string SQL_TYPE()
        {
            return "ORACLE";
        }
    }
}
