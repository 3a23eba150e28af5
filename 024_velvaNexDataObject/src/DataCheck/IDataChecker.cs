namespace velvaNex.DataObject.DataCheck
{
    /// <summary>
    /// 数据校验器
    /// </summary>
    public interface IDataChecker
    {
        /// <summary>
        /// 只进行数据校验。
        /// </summary>
        /// <returns>bool 
        /// true ---成功
        /// false-- 失败
        /// </returns>
        bool CheckData();

        /// <summary>
        /// 数据校验(含错误时，UI错误显示。如：ErrorProvider、MessageBox）
        /// </summary>
        /// <returns>bool. 
        /// true-- 成功
        /// false-- 失败
        /// </returns>
        bool CheckDataAndShowError();
    }
}
