/*
 * A property-grid editor that opens the chart collection dialog for a property and returns the
 * edited collection. GetEditStyle asks for a modal dialog only when a context with an instance
 * exists. EditValue then gets the designer's dialog service, builds the form from the current
 * value, and returns the form's Value on OK or the original value otherwise.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace iMESChart.Design
{
    public class ChartCollectionEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // With no context or instance, the base style is used, so the grid offers no edit
            // button.
            if (context == null || context.Instance == null)
                return base.GetEditStyle(context);

            return UITypeEditorEditStyle.Modal;
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (!(context != null && context.Instance != null) || provider == null)
                return value;

            IWindowsFormsEditorService service = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
            frmChartCollectionEditor editor = new frmChartCollectionEditor(value);
            
            // Any result other than OK, such as Cancel or closing the dialog, leaves the property
            // unchanged.
            if(service.ShowDialog(editor) == DialogResult.OK)
            {
                return editor.Value;
            }

            return value;
        }
    }
}
