// STAND-IN for the row and cell objects of the commercial Infragistics UltraWinGrid (rows of the data
// source, group-by rows, cells by key, sibling/child navigation, selection) with the members 015
// and 005 use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Infragistics.Win.UltraWinGrid
{
    public enum ChildRow { First }
    public enum SiblingRow { First, Next, Previous }

    public class RowsCollection : IEnumerable
    {
        internal readonly List<UltraGridRow> List = new List<UltraGridRow>();
        internal RowsCollection(UltraGridRow parentRow) { ParentRow = parentRow; }

        internal UltraGridRow ParentRow { get; }
        public int Count => List.Count;
        public UltraGridRow this[int index] => List[index];
        /// <summary>The rows as an object array.</summary>
        public object[] All => List.Cast<object>().ToArray();

        public void ExpandAll(bool recursive) { SetExpanded(true, recursive); }
        public void CollapseAll(bool recursive) { SetExpanded(false, recursive); }

        private void SetExpanded(bool expanded, bool recursive)
        {
            foreach (UltraGridRow row in List)
            {
                row.Expanded = expanded;
                if (recursive && row is UltraGridGroupByRow g) g.Rows.SetExpanded(expanded, true);
            }
        }

        internal void Add(UltraGridRow row) { row.ParentCollection = this; List.Add(row); }
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class UltraGridRow
    {
        private bool _expanded;
        private CellsCollection _cells;

        internal UltraGridRow(UltraGrid grid, UltraGridBand band, DataRowView listObject)
        {
            Grid = grid;
            Band = band;
            ListObject = listObject;
        }

        internal UltraGrid Grid { get; }
        public UltraGridBand Band { get; }
        /// <summary>The DataRowView the row shows (Nothing for a group-by row).</summary>
        internal object ListObject { get; set; }
        internal DataRowView RowView => (DataRowView)ListObject;
        public virtual bool IsGroupByRow => false;
        public RowsCollection ParentCollection { get; internal set; }
        public UltraGridRow ParentRow => ParentCollection?.ParentRow;
        public int Index => ParentCollection == null ? -1 : ParentCollection.List.IndexOf(this);
        public CellsCollection Cells => _cells ?? (_cells = new CellsCollection(this));
        /// <summary>True when a column filter hides the row.</summary>
        internal bool FilteredOut { get; set; }

        public bool Selected
        {
            get => Grid.Selected.Rows.Contains(this);
            set => Grid.SetRowSelected(this, value);
        }

        public bool Expanded
        {
            get => _expanded;
            set
            {
                if (_expanded == value) return;
                if (!IsGroupByRow) { _expanded = value; return; }
                var cancel = new CancelableRowEventArgs(this);
                if (value) Grid.RaiseBeforeRowExpanded(cancel); else Grid.RaiseBeforeRowCollapsed(cancel);
                if (cancel.Cancel) return;
                _expanded = value;
                Grid.OnExpansionChanged();
                if (value) Grid.RaiseAfterRowExpanded(new RowEventArgs(this)); else Grid.RaiseAfterRowCollapsed(new RowEventArgs(this));
            }
        }

        internal List<UltraGridRow> Siblings => ParentCollection?.List ?? new List<UltraGridRow> { this };

        /// <summary>The next, previous or first sibling a filter does not hide; Nothing at either end.</summary>
        public UltraGridRow GetSibling(SiblingRow sibling)
        {
            List<UltraGridRow> list = Siblings.Where(r => !r.FilteredOut || r == this).ToList();
            int i = list.IndexOf(this);
            UltraGridRow result;
            switch (sibling)
            {
                case SiblingRow.First: result = list.FirstOrDefault(); break;
                case SiblingRow.Next: result = i + 1 < list.Count ? list[i + 1] : null; break;
                default: result = i > 0 ? list[i - 1] : null; break;
            }
            return result != null && result.FilteredOut ? null : result;
        }

        public bool HasNextSibling() => GetSibling(SiblingRow.Next) != null;

        public virtual bool HasChild() => false;

        public virtual UltraGridRow GetChild(ChildRow child) => null;
    }

    /// <summary>A row standing for the rows that share one value of a group-by column.</summary>
    public class UltraGridGroupByRow : UltraGridRow
    {
        internal UltraGridGroupByRow(UltraGrid grid, UltraGridBand band, UltraGridColumn column, object value)
            : base(grid, band, null)
        {
            Column = column;
            Value = value;
            Rows = new RowsCollection(this);
        }

        public override bool IsGroupByRow => true;
        public UltraGridColumn Column { get; }
        public object Value { get; }
        public RowsCollection Rows { get; }
        internal int Depth { get { int d = 0; for (UltraGridRow p = ParentRow; p != null; p = p.ParentRow) d++; return d; } }

        public string Description =>
            Column.Header.Caption + " : " + (Value == null || Value is DBNull ? "(null)" : Value.ToString()) +
            " (" + CountDataRows() + " item" + (CountDataRows() == 1 ? "" : "s") + ")";

        internal int CountDataRows() =>
            Rows.List.Sum(r => r is UltraGridGroupByRow g ? g.CountDataRows() : (r.FilteredOut ? 0 : 1));

        public override bool HasChild() => Rows.List.Any(r => !r.FilteredOut);

        public override UltraGridRow GetChild(ChildRow child)
        {
            List<UltraGridRow> list = Rows.List.Where(r => !r.FilteredOut).ToList();
            return child == ChildRow.First ? list.FirstOrDefault() : list.LastOrDefault();
        }
    }

    public class CellsCollection : IEnumerable
    {
        private readonly UltraGridRow _row;
        private readonly Dictionary<UltraGridColumn, UltraGridCell> _cells = new Dictionary<UltraGridColumn, UltraGridCell>();
        internal CellsCollection(UltraGridRow row) { _row = row; }

        public UltraGridCell this[string key] => this[_row.Band.Columns[key]];

        public UltraGridCell this[UltraGridColumn column]
        {
            get
            {
                if (_row.IsGroupByRow) throw new InvalidOperationException("A group-by row has no cells.");
                if (!_cells.TryGetValue(column, out UltraGridCell cell))
                    _cells[column] = cell = new UltraGridCell(_row, column);
                return cell;
            }
        }

        public bool Exists(string key) => !_row.IsGroupByRow && _row.Band.Columns.Exists(key);

        public CellEnumerator GetEnumerator() =>
            new CellEnumerator(_row.IsGroupByRow ? new List<UltraGridCell>() :
                _row.Band.Columns.Cast<UltraGridColumn>().Select(c => this[c]).ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class CellEnumerator : IEnumerator
    {
        private readonly List<UltraGridCell> _list;
        private int _pos = -1;
        internal CellEnumerator(List<UltraGridCell> list) { _list = list; }
        public bool MoveNext() => ++_pos < _list.Count;
        public UltraGridCell Current => _list[_pos];
        object IEnumerator.Current => Current;
        public void Reset() { _pos = -1; }
    }

    public class UltraGridCell
    {
        internal UltraGridCell(UltraGridRow row, UltraGridColumn column) { Row = row; Column = column; }

        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }

        public object Value
        {
            get => Row.RowView[Column.Key];
            set => Row.RowView[Column.Key] = value ?? DBNull.Value;
        }

        public string Text
        {
            get
            {
                object v = Value;
                if (v == null || v is DBNull) return "";
                if (!string.IsNullOrEmpty(Column.Format) && v is IFormattable f) return f.ToString(Column.Format, null);
                return v.ToString();
            }
        }

        public bool IsInEditMode => Row.Grid.IsCellInEditMode(this);

        /// <summary>With MergedCellStyle Always, the cells of consecutive sibling rows holding the same
        /// value as this one (itself included, top to bottom); Nothing when the cell is not merged.</summary>
        public UltraGridCell[] GetMergedCells()
        {
            // This stub honours only Always. Infragistics also merges cells under OnlyWhenSorted
            // when the column is sorted.
            if (Row.Band.Layout.Override.MergedCellStyle != MergedCellStyle.Always) return null;
            List<UltraGridRow> list = Row.Siblings.Where(r => !r.FilteredOut && !r.IsGroupByRow).ToList();
            int i = list.IndexOf(this.Row), first = i, last = i;
            while (first > 0 && Equals(list[first - 1].Cells[Column].Value, Value)) first--;
            while (last + 1 < list.Count && Equals(list[last + 1].Cells[Column].Value, Value)) last++;
            if (first == last) return null;
            return list.GetRange(first, last - first + 1).Select(r => r.Cells[Column]).ToArray();
        }
    }

    public class SelectedRowsCollection : IEnumerable
    {
        internal readonly List<UltraGridRow> List = new List<UltraGridRow>();
        public int Count => List.Count;
        public UltraGridRow this[int index] => List[index];
        public bool Contains(UltraGridRow row) => List.Contains(row);
        public IEnumerator GetEnumerator() => List.ToList().GetEnumerator();
    }

    public class Selected
    {
        public SelectedRowsCollection Rows { get; } = new SelectedRowsCollection();
    }
}
