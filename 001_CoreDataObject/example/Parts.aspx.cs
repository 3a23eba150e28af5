using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using Core.DataObject.BasedWebForm;

namespace CoreDataObject.Example
{
    /// <summary>
    /// Rows of example_part through WebDataGridAudiBase: the grid's columns and captions come from the
    /// XML layout, the detail fields (TextBoxCol&lt;column&gt;) add, save and delete a row, "選擇" loads a row
    /// into them, and checkData() (WebBasedDataChecker) checks them in the browser.
    /// </summary>
    public class Parts : Page
    {
        const string ListSql = "Select * From example_part Order By part_no";

        protected DataGrid dgParts;
        WebDataGridAudiBase audi;

        protected void Page_Load(object sender, EventArgs e)
        {
            audi = new WebDataGridAudiBase(dgParts, "example_part", "example_part", this);
            if (!IsPostBack)
            {
                audi.QueryData(ListSql);
                audi.BindDetailControlLabel();
            }
        }

        protected void dgParts_ItemCommand(object sender, DataGridCommandEventArgs e)
        {
            audi.DataGridItemCommand(e);
        }

        protected void btnNew_Click(object sender, EventArgs e)
        {
            audi.SaveData(AudiOperation.New);
            audi.QueryData(ListSql);
        }

        protected void btnUpdate_Click(object sender, EventArgs e)
        {
            audi.SaveData(AudiOperation.Update);
            audi.QueryData(ListSql);
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            audi.SaveData(AudiOperation.Delete);
            audi.QueryData(ListSql);
        }

        protected void Page_Unload(object sender, EventArgs e)
        {
            if (audi != null) audi.Dispose();
        }
    }
}
