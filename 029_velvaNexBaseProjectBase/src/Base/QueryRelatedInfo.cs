/*
 * Options read by DBBase.Base_GetMultiTypeData: return mode, page number, optional page size and
 * ORDER BY text.
 */
namespace velvaNex.Base.ProjectBase.Base
{
    public class QueryRelatedInfo
    {
        /// <summary>
        /// Defaults to a List of all rows, since PageNum 0 turns paging off.
        /// </summary>
        public QueryRelatedInfo() {
            ReturnType = ReturnMode.List;
            PageNum = 0;
        }

        public string Columns { get; set; }

        public ReturnMode ReturnType { get; set; }

        public int PageNum { get; set; }

        public int? PageSize { get; set; }

        public string OrderBy { get; set; }
    }

}
