/*
 * These are collection editors for the chart's item collections, one per kind of data, mark line,
 * zoom and title list. Apart from their names, the ten classes are identical. Each constructor
 * passes the edited collection's type to CollectionEditor, which works out the item type from it.
 * Each class overrides GetDisplayText, so every entry in the editor's member list shows that item
 * type's name instead of the default text built from the item itself.
 */
using System;
using System.ComponentModel.Design;

namespace iMESChart.Design
{
    public class BarDataCollectionEditor : CollectionEditor
    {
        /// <summary>
        /// The type passed in is the collection property's type, not the item type.
        /// </summary>
        public BarDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            // Every member gets the same label: three items of one item type all show that type's
            // name. Entries can then be told apart only by their position and by the property
            // grid.
            return CollectionItemType.Name;
        }
    }

    public class LineDataCollectionEditor : CollectionEditor
    {
        public LineDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            // Same labelling as above, applied to the line data collection.
            return CollectionItemType.Name;
        }
    }

    public class PieDataCollectionEditor : CollectionEditor
    {
        public PieDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            return CollectionItemType.Name;
        }
    }

    public class ScatterDataCollectionEditor : CollectionEditor
    {
        public ScatterDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            return CollectionItemType.Name;
        }
    }

    public class EffectScatterDataCollectionEditor : CollectionEditor
    {
        public EffectScatterDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            return CollectionItemType.Name;
        }
    }

    public class GaugeDataCollectionEditor : CollectionEditor
    {
        public GaugeDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            return CollectionItemType.Name;
        }
    }

    public class BoxplotDataCollectionEditor : CollectionEditor
    {
        public BoxplotDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            return CollectionItemType.Name;
        }
    }

    public class MarkLineDataCollectionEditor : CollectionEditor
    {
        public MarkLineDataCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            return CollectionItemType.Name;
        }
    }

    public class DataZoomCollectionEditor : CollectionEditor
    {
        public DataZoomCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            return CollectionItemType.Name;
        }
    }

    public class TitleCollectionEditor : CollectionEditor
    {
        public TitleCollectionEditor(Type type) : base(type) { }

        protected override string GetDisplayText(object value)
        {
            // As with the other editors, title entries share one label, so reordering is the only
            // visible change in the list.
            return CollectionItemType.Name;
        }
    }
}
