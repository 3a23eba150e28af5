/*
 * Designer collection editor that labels every list entry with the item type's name, whatever that
 * entry holds.
 */
using System.ComponentModel.Design;

namespace iMESChart.Design
{
    public class AxisCollectionEditor : CollectionEditor
    {
        public AxisCollectionEditor(System.Type type) : base(type)
        {
        }

        protected override string GetDisplayText(object value)
        {
            return base.CollectionItemType.Name;
        }
    }
}
