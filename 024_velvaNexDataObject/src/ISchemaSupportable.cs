using System;
using System.Data;

namespace velvaNex.DataObject
{
    /// <summary>
    /// 对象参数化接口
    /// </summary>
    public interface ISchemaSupportable
    {
        /// <summary>
        /// 获取当前表的表结构
        /// </summary>
        /// <returns>表结构</returns>
        DataTable GetSchemaTable();

        /// <summary>
        /// GetSchemaTable
        /// </summary>
        /// <param name="newTableOrSql">新表名称或者SQL语句</param>
        /// <returns>还回指定表名称的表结构</returns>
        DataTable GetSchemaTable(string newTableOrSql);

        /// <summary>
        /// 组宝生成指定的数据列字符串
        /// </summary>
        /// <param name="value">数据值</param>
        /// <param name="sqlType">类型：
        /// TypeCode: Empty-Null, Object-Binary, Int32-int/int32/eof/var/bit, Decimal, Double, Single, DateTime, String-null, String-其它
        /// </param>
        /// <returns>
        /// 拼出的 SQL 字符
        /// SQL Server: DateTime变为YYYYMMDD
        /// Oracle: DateTime变为YYYYMMDD HH:mi:ss
        /// Access: DateTime变为m/dd/yyyy（美国格式）
        /// </returns>
        string GenerateColumnString(string value, Type sqlType);

        /// <summary>
        /// TableName
        /// </summary>
        string TableName
        {
            // Read-only here; implementers decide how the table name is set, and GetSchemaTable()
            // with no argument depends on it.
            get;
        }
    }
}
