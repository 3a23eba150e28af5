/*
 * Supplies a provider's connection, command and data adapter objects, plus SQL_TYPE and GetMark
 * strings.
 */
using System.Data;

namespace Core.DataObject
{
    public interface IConnectionBuilder
    {
        string SQL_TYPE();
        IDbConnection GetConnection();
        IDbCommand GetDbCommand();
        IDbDataAdapter GetDataAdapter();
        string GetMark();
    }
}
