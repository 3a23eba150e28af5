/*
 * Builder for the OLE DB provider: each factory call creates a new OleDbConnection,
 * OleDbDataAdapter or OleDbCommand, stores it in the inherited field and returns it, so the field
 * holds only the latest object.
 */
using System;
using System.Data;
using System.Data.OleDb;


namespace Core.DataObject
{
    public class OleDbConnectionBuilder : BaseConnectionBuilder
    {
        public OleDbConnectionBuilder(String connectionString)
            : base(connectionString)
        {
        }

        public override IDbConnection GetConnection()
        {
            // The connection is created but not opened.
            connection = new OleDbConnection(connectionString);

            return connection;
        }

        public override IDbDataAdapter GetDataAdapter()
        {
            dataAdapter = new OleDbDataAdapter();

            return dataAdapter;
        }

        public override IDbCommand GetDbCommand()
        {
            command = new OleDbCommand();

            return command;
        }

        public override String GetMark()
        {
            return ":";
        }

        public override String SQL_TYPE()
        {
            return "OLEDB";
        }
    }
}
