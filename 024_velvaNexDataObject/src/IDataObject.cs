using System.Collections.Generic;
using System.Data;

namespace velvaNex.DataObject
{
    /// <summary>
    /// 数据对象接口定义
    /// </summary>
    public interface IDataObject
    {
        /// <summary>
        /// 执行SQL语句返回受影响记录数
        /// </summary>
        /// <param name="sql">SQL语句</param>
        /// <returns>受影响的记录数</returns>
        int ExecuteNonQuery(string sql);

        /// <summary>
        /// 执行SQL语句，返回受影响记录数．
        /// </summary>
        /// <param name="sql">参数化带标记的Sql语句</param>
        /// <param name="parameters">参数列表对象</param>
        /// <returns>受影响记录数</returns>
        int ExecuteNonQuery(string sql, List<IDbDataParameter> parameters);

        /// <summary>
        /// 返回指定SQL语句的DataTable
        /// </summary>
        /// <param name="sql">要执行的SQL语句</param>
        /// <returns>DataTable</returns>
        DataTable GetDataTableBySql(string sql);

        /// <summary>
        /// 参数化SQL方式获取DataTable(放置SQL注入)
        /// </summary>
        /// <param name="sql">参数化带标记的Sql语句</param>
        /// <param name="parameters">参数列表对象</param>
        /// <returns>DataTable对象</returns>
        DataTable GetDataTableBySql(string sql, List<IDbDataParameter> parameters);
       /// <summary>
       /// 参数化SQL方式获取DataTable(分页方式)
       /// </summary>
       /// <param name="sql">参数化带标记的Sql语句</param>
       /// <param name="startRecord">开始索引</param>
       /// <param name="maxRecord">记录大小</param>
       /// <param name="srcTable">内存表格名称</param>
       /// <returns>DataTable对象</returns>
        DataTable GetDataTableBySql(string sql, int startRecord, int maxRecord, string srcTable);

        /// <summary>
        /// 启动事务
        /// </summary>
        void BeginTransaction();

        /// <summary>
        /// 提交事务
        /// </summary>
        void Commit();

        /// <summary>
        /// 当前事务回滚
        /// </summary>
        void Rollback();
        /// <summary>
        /// 返回当前的内部连接。
        /// </summary>
        IDbConnection Connection { get; }
    }
}
