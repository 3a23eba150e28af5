namespace velvaNex.Base.ProjectBase
{
    /// <summary>
    /// 採計原則
    /// Shift:依班次採計,Dept:依部門採計,ShiftAndDept:依班次及部門採計
    /// </summary>
    public enum ShiftDeptType
    {
        /// <summary>
        /// Shift is 0, Dept is 1 and ShiftAndDept is 2.
        /// </summary>
        Shift, Dept, ShiftAndDept
    }
}
