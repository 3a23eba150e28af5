/*
 * Database access contract: non-query execution and DataTable reads, optionally parameterized or
 * paged by start record and count, plus explicit transaction calls over the exposed Connection.
 */
using System.Data;
using System.Collections.Generic;

namespace Core.DataObject
{
    public interface IDataObject
    {
        int ExecuteNonQuery(string sql);
        int ExecuteNonQuery(string sql, List<IDbDataParameter> parameters);
        DataTable GetDataTableBySql(string sql);
        DataTable GetDataTableBySql(string sql, List<IDbDataParameter> parameters);
        DataTable GetDataTableBySql(string sql, int startRecord, int maxRecord, string srcTable);

        void BeginTransaction();
        void Commit();
        void Rollback();

        IDbConnection Connection { get; }
    }
}
