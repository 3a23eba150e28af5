using System.Data;

namespace velvaNex.DataObject
{
    /// <summary>
    /// 数据库连接标识对象。
    /// </summary>
    public interface IConnectionBuilder
    {
        /// <summary>
        /// Tostring()函数输出
        /// </summary>
        /// <returns>数据库类型</returns>
        string SQL_TYPE();

        /// <summary>
        /// 得到当前数据库连接对象
        /// </summary>
        /// <returns>数据库连接</returns>
        IDbConnection GetConnection();
        /// <summary>
        /// 得到当前数据适配器
        /// </summary>
        /// <returns>数据适配器</returns>
        IDbDataAdapter GetDataAdapter();
        /// <summary>
        /// 得到当前数据访问对象。
        /// </summary>
        /// <returns>数据访问对象。</returns>
        IDbCommand GetDbCommand();
        /// <summary>
        /// 得到数据参数的前缀标记。
        /// </summary>
        string GetMark();
    }
}
