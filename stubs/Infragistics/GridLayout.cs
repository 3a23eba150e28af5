// STAND-IN for the layout objects of the commercial Infragistics UltraWinGrid (UltraGridLayout, bands,
// columns, overrides, group-by box) with the members 015 and 005 use. The layout saves to and
// loads from an XML file of its own (columns' hidden state, width, caption, order and fixing,
// group-by columns, column filters and the menu switches).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Xml;
using Infragistics.Win;
using Infragistics.Win.UltraWinScrollBar;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>
    /// Only Immediate is declared here, while Infragistics also offers a deferred scroll style.
    /// </summary>
    public enum ScrollStyle { Immediate }
    /// <summary>
    /// Only MultiBand is declared here, while Infragistics also has a single-band view style.
    /// </summary>
    public enum ViewStyle { MultiBand }
    public enum ViewStyleBand { OutlookGroupBy }
    public enum RowFilterMode { Default, AllRowsInBand }
    /// <summary>
    /// Only Default and SortMulti are declared here, while Infragistics also offers selecting and
    /// single-column and external sorting on header click.
    /// </summary>
    public enum HeaderClickAction { Default, SortMulti }
    [Flags] public enum AllowMultiCellOperation { Default = 0, None = 1, Copy = 2 }
    public enum CellClickAction { Default, CellSelect }
    public enum ShowExpansionIndicator { Default }
    /// <summary>Always merges a column's cells holding equal values in consecutive rows.</summary>
    public enum MergedCellStyle { Default, Always }

    public class UltraGridLayout
    {
        private readonly UltraGrid _grid;

        internal UltraGridLayout(UltraGrid grid)
        {
            _grid = grid;
            GroupByBox = new GroupByBox(this);
            Override = new UltraGridOverride(this);
            Bands = new BandsCollection();
        }

        internal UltraGrid Grid => _grid;
        internal void Changed() { _grid?.OnLayoutChanged(); }

        public GroupByBox GroupByBox { get; }
        public UltraGridOverride Override { get; }
        public BandsCollection Bands { get; }
        public int InterBandSpacing { get; set; }
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public ScrollBarLook ScrollBarLook { get; set; } = new ScrollBarLook();
        public ScrollStyle ScrollStyle { get; set; }
        public ViewStyle ViewStyle { get; set; }
        public ViewStyleBand ViewStyleBand { get; set; }

        private bool _useFixedHeaders;
        public bool UseFixedHeaders { get => _useFixedHeaders; set { _useFixedHeaders = value; Changed(); } }

        /// <summary>The grid's element tree, built for hit tests at the point asked for.</summary>
        public UIElement UIElement => new UltraGridUIElement(_grid);

        /// <summary>
        /// Save writes an XML document of this stub's own layout here, keeping only the group-by
        /// box, group-by, row-filter and fixed-header switches and the per-band columns, group-by
        /// columns and filters, unlike Infragistics, whose Save writes its own binary layout
        /// format.
        /// </summary>
        public void Save(string fileName)
        {
            var doc = new XmlDocument();
            XmlElement root = doc.CreateElement("UltraGridLayout");
            doc.AppendChild(root);
            root.SetAttribute("GroupByBoxHidden", XmlConvert.ToString(GroupByBox.Hidden));
            root.SetAttribute("AllowGroupBy", Override.AllowGroupBy.ToString());
            root.SetAttribute("AllowRowFiltering", Override.AllowRowFiltering.ToString());
            root.SetAttribute("UseFixedHeaders", XmlConvert.ToString(UseFixedHeaders));
            foreach (UltraGridBand band in Bands)
            {
                XmlElement b = doc.CreateElement("Band");
                b.SetAttribute("Index", band.Index.ToString());
                root.AppendChild(b);
                foreach (UltraGridColumn c in band.Columns)
                {
                    XmlElement ce = doc.CreateElement("Column");
                    ce.SetAttribute("Key", c.Key);
                    ce.SetAttribute("Hidden", XmlConvert.ToString(c.Hidden));
                    ce.SetAttribute("Width", c.Width.ToString());
                    ce.SetAttribute("Caption", c.Header.Caption);
                    ce.SetAttribute("Fixed", XmlConvert.ToString(c.Header.Fixed));
                    b.AppendChild(ce);
                }
                foreach (UltraGridColumn c in band.SortedColumns)
                {
                    XmlElement g = doc.CreateElement("GroupBy");
                    g.SetAttribute("Key", c.Key);
                    b.AppendChild(g);
                }
                foreach (KeyValuePair<string, string> f in band.Filters)
                {
                    XmlElement fe = doc.CreateElement("Filter");
                    fe.SetAttribute("Key", f.Key);
                    fe.SetAttribute("Value", f.Value);
                    b.AppendChild(fe);
                }
            }
            doc.Save(fileName);
        }

        /// <summary>
        /// Load reads only the XML that Save above writes; bands whose index is beyond the current
        /// bands and columns whose key no longer exists are skipped, and columns missing from the
        /// file keep their place after the listed ones.
        /// </summary>
        public void Load(string fileName)
        {
            var doc = new XmlDocument();
            doc.Load(fileName);
            XmlElement root = doc.DocumentElement;
            GroupByBox.Hidden = XmlConvert.ToBoolean(root.GetAttribute("GroupByBoxHidden"));
            Override.AllowGroupBy = (DefaultableBoolean)Enum.Parse(typeof(DefaultableBoolean), root.GetAttribute("AllowGroupBy"));
            Override.AllowRowFiltering = (DefaultableBoolean)Enum.Parse(typeof(DefaultableBoolean), root.GetAttribute("AllowRowFiltering"));
            UseFixedHeaders = XmlConvert.ToBoolean(root.GetAttribute("UseFixedHeaders"));
            foreach (XmlElement b in root.SelectNodes("Band"))
            {
                int index = int.Parse(b.GetAttribute("Index"));
                if (index >= Bands.Count) continue;
                UltraGridBand band = Bands[index];
                var order = new List<UltraGridColumn>();
                foreach (XmlElement ce in b.SelectNodes("Column"))
                {
                    if (!band.Columns.Exists(ce.GetAttribute("Key"))) continue;
                    UltraGridColumn c = band.Columns[ce.GetAttribute("Key")];
                    c.Hidden = XmlConvert.ToBoolean(ce.GetAttribute("Hidden"));
                    c.Width = int.Parse(ce.GetAttribute("Width"));
                    c.Header.Caption = ce.GetAttribute("Caption");
                    c.Header.Fixed = XmlConvert.ToBoolean(ce.GetAttribute("Fixed"));
                    order.Add(c);
                }
                band.Columns.Reorder(order);
                band.SortedColumns.Clear();
                foreach (XmlElement g in b.SelectNodes("GroupBy"))
                    if (band.Columns.Exists(g.GetAttribute("Key")))
                        band.SortedColumns.Add(band.Columns[g.GetAttribute("Key")], false, true);
                band.Filters.Clear();
                foreach (XmlElement fe in b.SelectNodes("Filter"))
                    band.Filters[fe.GetAttribute("Key")] = fe.GetAttribute("Value");
            }
            _grid?.OnDataShapeChanged();
        }
    }

    public class GroupByBox
    {
        private readonly UltraGridLayout _layout;
        private bool _hidden;
        private string _prompt = "Drag a column header here to group by that column.";
        internal GroupByBox(UltraGridLayout layout) { _layout = layout; }

        public bool Hidden { get => _hidden; set { _hidden = value; _layout.Changed(); } }
        public string Prompt { get => _prompt; set { _prompt = value; _layout.Changed(); } }
        public Appearance PromptAppearance { get; set; } = new Appearance();
    }

    public class UltraGridOverride
    {
        private readonly UltraGridLayout _layout;
        private DefaultableBoolean _allowGroupBy, _allowRowFiltering, _allowUpdate;
        internal UltraGridOverride(UltraGridLayout layout) { _layout = layout; }

        public int GroupByRowPadding { get; set; }
        public int RowSpacingAfter { get; set; }
        public int RowSpacingBefore { get; set; }
        public int TemplateAddRowSpacingAfter { get; set; }
        public int TemplateAddRowSpacingBefore { get; set; }
        public Appearance HeaderAppearance { get; set; } = new Appearance();
        public Appearance RowAppearance { get; set; } = new Appearance();
        public Appearance RowSelectorAppearance { get; set; } = new Appearance();
        public Appearance FilteredInCellAppearance { get; set; } = new Appearance();
        public Appearance FixedHeaderAppearance { get; set; } = new Appearance();
        public Appearance FixedCellAppearance { get; set; } = new Appearance();
        public Color FixedCellSeparatorColor { get; set; }
        public DefaultableBoolean AllowGroupBy { get => _allowGroupBy; set { _allowGroupBy = value; _layout.Changed(); } }
        public DefaultableBoolean AllowRowFiltering { get => _allowRowFiltering; set { _allowRowFiltering = value; _layout.Changed(); } }
        public DefaultableBoolean AllowUpdate { get => _allowUpdate; set { _allowUpdate = value; _layout.Changed(); } }
        /// <summary>Rows are never deleted from the grid's own UI here.</summary>
        public DefaultableBoolean AllowDelete { get; set; }
        public RowFilterMode RowFilterMode { get; set; }
        public HeaderClickAction HeaderClickAction { get; set; }
        public AllowMultiCellOperation AllowMultiCellOperations { get; set; }
        public CellClickAction CellClickAction { get; set; }
        public ShowExpansionIndicator ExpansionIndicator { get; set; }
        public MergedCellStyle MergedCellStyle { get; set; }
    }

    public class BandsCollection : IEnumerable
    {
        private readonly List<UltraGridBand> _bands = new List<UltraGridBand>();
        public int Count => _bands.Count;
        public UltraGridBand this[int index] => _bands[index];
        /// <summary>
        /// Set replaces every band at once, and only code in this assembly can call it, so the host
        /// cannot add bands itself.
        /// </summary>
        internal void Set(params UltraGridBand[] bands) { _bands.Clear(); _bands.AddRange(bands); }
        public IEnumerator GetEnumerator() => _bands.GetEnumerator();
    }

    public class UltraGridBand
    {
        internal UltraGridBand(UltraGridLayout layout, int index, string key)
        {
            Layout = layout;
            Index = index;
            Key = key;
            Columns = new ColumnsCollection(this);
            SortedColumns = new SortedColumnsCollection(this);
        }

        public UltraGridLayout Layout { get; }
        public int Index { get; }
        public string Key { get; }
        public ColumnsCollection Columns { get; }
        public bool AutoPreviewEnabled { get; set; }
        /// <summary>The columns the rows are grouped by (group-by box), outermost first.</summary>
        public SortedColumnsCollection SortedColumns { get; }
        /// <summary>Column key to the value its filter lets through (the header filter list).</summary>
        internal Dictionary<string, string> Filters { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    public class SortedColumnsCollection : IEnumerable
    {
        private readonly UltraGridBand _band;
        private readonly List<UltraGridColumn> _groupBy = new List<UltraGridColumn>();
        internal SortedColumnsCollection(UltraGridBand band) { _band = band; }

        public int Count => _groupBy.Count;
        public UltraGridColumn this[int index] => _groupBy[index];

        /// <summary>Groups the band's rows by the column when groupBy is true.</summary>
        public void Add(UltraGridColumn column, bool descending, bool groupBy)
        {
            // This stub ignores descending and does nothing when groupBy is false, so it only
            // records group-by columns, while Infragistics also sorts the band by a column added
            // without grouping.
            if (!groupBy || _groupBy.Contains(column)) return;
            _groupBy.Add(column);
            _band.Layout.Grid?.OnDataShapeChanged();
        }

        public void Remove(UltraGridColumn column)
        {
            if (_groupBy.Remove(column)) _band.Layout.Grid?.OnDataShapeChanged();
        }

        /// <summary>
        /// Clear empties the list without asking the grid to regroup, unlike Add and Remove, so a
        /// caller must refresh afterwards, as Load does with OnDataShapeChanged.
        /// </summary>
        public void Clear() { _groupBy.Clear(); }
        public IEnumerator GetEnumerator() => _groupBy.GetEnumerator();
    }

    public class ColumnsCollection : IEnumerable
    {
        private readonly UltraGridBand _band;
        private readonly List<UltraGridColumn> _columns = new List<UltraGridColumn>();
        internal ColumnsCollection(UltraGridBand band) { _band = band; }

        public int Count => _columns.Count;
        public UltraGridColumn this[int index] => _columns[index];

        public UltraGridColumn this[string key]
        {
            get
            {
                UltraGridColumn c = Find(key);
                if (c == null) throw new ArgumentException("Key not found: " + key, nameof(key));
                return c;
            }
        }

        public bool Exists(string key) => Find(key) != null;

        internal UltraGridColumn Find(string key) =>
            key == null ? null : _columns.FirstOrDefault(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase));

        internal void Add(UltraGridColumn column) { _columns.Add(column); }

        internal void Reorder(List<UltraGridColumn> first)
        {
            List<UltraGridColumn> rest = _columns.Where(c => !first.Contains(c)).ToList();
            _columns.Clear();
            _columns.AddRange(first);
            _columns.AddRange(rest);
        }

        public ColumnEnumerator GetEnumerator() => new ColumnEnumerator(_columns);
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ColumnEnumerator : IEnumerator
    {
        private readonly List<UltraGridColumn> _list;
        private int _pos = -1;
        internal ColumnEnumerator(List<UltraGridColumn> list) { _list = list; }
        public bool MoveNext() => ++_pos < _list.Count;
        public UltraGridColumn Current => _list[_pos];
        object IEnumerator.Current => Current;
        public void Reset() { _pos = -1; }
    }

    public class UltraGridColumn
    {
        private bool _hidden;
        private int _width = 100;

        internal UltraGridColumn(UltraGridBand band, string key, Type dataType)
        {
            Band = band;
            Key = key;
            DataType = dataType;
            Header = new ColumnHeader(this);
        }

        public UltraGridBand Band { get; }
        public string Key { get; }
        public Type DataType { get; }
        public ColumnHeader Header { get; }
        /// <summary>
        /// Index is found by searching the band's column list each time it is read, so it follows
        /// Reorder, and it is -1 for a column no longer in that list.
        /// </summary>
        public int Index => Band.Columns.Cast<UltraGridColumn>().ToList().IndexOf(this);
        public bool Hidden { get => _hidden; set { _hidden = value; Band.Layout.Changed(); } }
        public int Width { get => _width; set { _width = value; Band.Layout.Changed(); } }
        public DefaultableBoolean CellMultiLine { get; set; }
        /// <summary>.NET format string of the column's values (shown and exported).</summary>
        public string Format { get; set; }
    }

    public class ColumnHeader
    {
        private string _caption;
        private bool _fixed;
        internal ColumnHeader(UltraGridColumn column) { Column = column; _caption = column.Key; }

        public UltraGridColumn Column { get; }
        public string Caption { get => _caption; set { _caption = value; Column.Band.Layout.Changed(); } }
        /// <summary>Fixed columns stay at the left while the rest scroll (with UseFixedHeaders on).</summary>
        public bool Fixed { get => _fixed; set { _fixed = value; Column.Band.Layout.Changed(); } }
    }
}
