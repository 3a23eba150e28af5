/*
 * Abstract base for provider-specific builders: it stores the connection string and declares
 * factory methods that subclasses implement to create a connection, adapter and command, plus two
 * string hooks for a parameter marker and a provider label.
 */
using System;
using System.Data;

namespace Core.DataObject
{
    /// <summary> BaseConnectionBuilder </summary>
    public abstract class BaseConnectionBuilder : IConnectionBuilder
    {
        protected String connectionString;

        protected IDbConnection connection;

        protected IDbDataAdapter dataAdapter;

        protected IDbCommand command;

        #region IConnectionBuilder Members

        public abstract IDbConnection GetConnection();

        public abstract IDbDataAdapter GetDataAdapter();

        public abstract IDbCommand GetDbCommand();

        public abstract String GetMark();

        public abstract String SQL_TYPE();

        #endregion

        protected BaseConnectionBuilder(String connectionString)
        {
            this.connectionString = connectionString;
        }
    }
}
