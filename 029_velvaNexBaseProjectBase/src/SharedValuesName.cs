namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// 系統共用物件的 Key 值
    /// </summary>
    public enum SharedValuesName
    {
        /// <summary>
        /// 員工編號
        /// </summary>
        EmployeesID,
        /// <summary>
        /// 員工名稱
        /// </summary>
        EmployeesName,
        /// <summary>
        /// 班別代碼
        /// </summary>
        WorGroupID,
        /// <summary>
        /// 班別名稱
        /// </summary>
        WorGroupName,
    }
}
