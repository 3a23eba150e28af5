using System.Web.UI.WebControls;

namespace Core.DataObject.DataSourceSupport
{
    /// <summary>
    /// Summary description for DropDownListDataSourceBase.
    /// </summary>
    public abstract class DropDownListDataSourceBase
    {
        protected DropDownListDataSourceBase()
        {
        }
    }
}
