/*
 * Designer collection editor that labels every grid entry with the item type name, ignoring each
 * entry's values.
 */
using System.ComponentModel.Design;

namespace iMESChart.Design
{
    public class GridCollectionEditor : CollectionEditor
    {
        public GridCollectionEditor(System.Type type) : base(type)
        {
        }

        protected override string GetDisplayText(object value)
        {
            return base.CollectionItemType.Name;
        }
    }
}
