/*
 * Holds one paging summary as strings: count is the number of pages and TotalCount the number of
 * rows.
 */
namespace velvaNex.Base.ProjectBase.Base
{
    public class PageDataCount : CDOBase
    {
        public string count { get; set; }

        public string TotalCount { get; set; }

        public PageDataCount() : base() { }
    }
}
