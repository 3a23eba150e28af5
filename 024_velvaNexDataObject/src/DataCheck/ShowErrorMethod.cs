namespace velvaNex.DataObject.DataCheck
{
    /// <summary>
    /// 错误显示方法枚举
    /// </summary>
    public enum ShowErrorMethod
    {
        /// <summary>
        /// 错误提示显示
        /// </summary>
        ErrorProvider,
        /// <summary>
        /// 采用消息框显示
        /// </summary>
        MessageBox
    }
}
