/*
 * Reads schema for its own table or for a given table or SQL, and formats a column value by type.
 */
using System;
using System.Data;

namespace Core.DataObject
{
    public interface ISchemaSupportable
    {
        string TableName { get; }
        DataTable GetSchemaTable();
        DataTable GetSchemaTable(string newTableOrSql);
        string GenerateColumnString(string value, Type sqlType);
    }
}
