using System;
using System.Web.UI.WebControls;
using Core.DataObject.BasedWebForm;
using Core.DataObject.DataSourceSupport;

namespace CoreDataObject.Example
{
    /// <summary>
    /// One row of example_part through WebAudiBase: the drop-down (WebFormUtility.BindDropDownList) picks
    /// the row, the FormView shows it through an ObjectDataSource on WebAudiBase.Query, "存檔" saves it,
    /// and checkData() (WebBasedEnhancedDataChecker) checks the fields in the browser first.
    /// </summary>
    public class PartForm : BaseForm
    {
        protected DropDownList ddlPart;
        protected FormView fvPart;
        protected GridView gvParts;
        WebAudiBase audi;

        public override CompositeDataBoundControl DataInputView { get { return fvPart; } }
        public override GridView DataListView { get { return gvParts; } }

        protected void Page_Load(object sender, EventArgs e)
        {
            audi = new WebAudiBase("example_part", fvPart, this);
            if (!IsPostBack)
            {
                WebFormUtility.BindDropDownList(audi.DataObject, "Select part_no, part_name From example_part Order By part_no",
                    ddlPart, "part_name", "part_no");
                ddlPart.DataBind();
            }
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {
            audi.SaveData(Session.SessionID, AudiOperation.Update);
            gvParts.DataBind();
        }
    }
}
