// STAND-IN for the commercial Infragistics UltraGrid control, on a WinForms DataGridView: it shows the
// rows and columns of its DataSource (DataTable, DataView or a DataSet's first table), raises
// InitializeLayout and InitializeRow as it fills, keeps the active row, cell and selected rows
// (AfterRowActivate is raised when ActiveRow is set in code too), groups rows by the columns
// dragged into the group-by box, filters by a header value list, fixes columns at the left with
// fixed headers on, copies, and passes the inner view's mouse, key, focus and paint events on as
// its own. Members are those 015 and 005 use.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public partial class UltraGrid : Control, ISupportInitialize
    {
        private const int IconWidth = 14;
        private readonly GridView _view;
        private readonly GroupByBoxPanel _box;
        private readonly Label _caption;
        private object _dataSource;
        private DataView _dataView;
        private Dictionary<DataRow, UltraGridRow> _rowObjects = new Dictionary<DataRow, UltraGridRow>();
        private Dictionary<string, UltraGridGroupByRow> _groupObjects = new Dictionary<string, UltraGridGroupByRow>();
        private RowsCollection _rows = new RowsCollection(null);
        private readonly List<UltraGridRow> _display = new List<UltraGridRow>();
        private readonly List<UltraGridColumn> _viewColumns = new List<UltraGridColumn>();
        private bool _rowsDirty, _refreshPosted;
        private UltraGridRow _activeRow;
        private UltraGridCell _activeCell;
        private UltraGridRow _editedRow;
        private int _sync, _suspend;
        private Point _dragStart;
        private UltraGridColumn _dragColumn;

        public UltraGrid()
        {
            DisplayLayout = new UltraGridLayout(this);
            Selected = new Selected();
            _view = new GridView(this) { Dock = DockStyle.Fill };
            _box = new GroupByBoxPanel(this) { Dock = DockStyle.Top, Height = 30 };
            _caption = new Label { Dock = DockStyle.Top, Height = 20, Visible = false, TextAlign = ContentAlignment.MiddleLeft,
                BackColor = SystemColors.ActiveCaption, ForeColor = SystemColors.ActiveCaptionText };
            Controls.Add(_view);
            Controls.Add(_box);
            Controls.Add(_caption);
            WireView();
        }

        #region events
        public event EventHandler<InitializeLayoutEventArgs> InitializeLayout;
        public event EventHandler<InitializeRowEventArgs> InitializeRow;
        /// <summary>
        /// The print, template add-row, row insert and delete, cell button and cell drop-down
        /// events declared here are never raised in this stub, unlike Infragistics, which raises
        /// them when printing, adding or deleting rows, clicking a cell button or dropping down a
        /// cell list.
        /// </summary>
        public event EventHandler<InitializeTemplateAddRowEventArgs> InitializeTemplateAddRow;
        public event EventHandler<CancelablePrintEventArgs> InitializePrint;
        public event EventHandler<CancelablePrintPreviewEventArgs> InitializePrintPreview;
        public event EventHandler<CancelableLogicalPrintPageEventArgs> InitializeLogicalPrintPage;
        public event EventHandler AfterRowActivate;
        public event EventHandler AfterCellActivate;
        public event EventHandler<CellEventArgs> AfterCellUpdate;
        public event EventHandler<CellEventArgs> AfterCellCancelUpdate;
        public event EventHandler<CellEventArgs> CellChange;
        public event EventHandler<CellEventArgs> ClickCellButton;
        public event EventHandler<RowEventArgs> AfterRowCollapsed;
        public event EventHandler<RowEventArgs> AfterRowExpanded;
        public event EventHandler<RowEventArgs> AfterRowCancelUpdate;
        public event EventHandler<RowEventArgs> AfterRowInsert;
        public event EventHandler<RowEventArgs> AfterRowUpdate;
        public event EventHandler<RowEventArgs> BeforeRowActivate;
        public event EventHandler AfterRowsDeleted;
        public event EventHandler<AfterSelectChangeEventArgs> AfterSelectChange;
        public event EventHandler<BeforeSelectChangeEventArgs> BeforeSelectChange;
        public event EventHandler<BeforeCellUpdateEventArgs> BeforeCellUpdate;
        public event EventHandler<CancelableCellEventArgs> BeforeCellActivate;
        public event EventHandler<CancelableCellEventArgs> BeforeCellCancelUpdate;
        public event EventHandler<CancelableCellEventArgs> BeforeCellListDropDown;
        public event EventHandler<CancelableRowEventArgs> BeforeRowCancelUpdate;
        public event EventHandler<CancelableRowEventArgs> BeforeRowCollapsed;
        public event EventHandler<CancelableRowEventArgs> BeforeRowExpanded;
        public event EventHandler<CancelableRowEventArgs> BeforeRowUpdate;
        public event EventHandler<BeforeRowInsertEventArgs> BeforeRowInsert;
        public event EventHandler<BeforeRowsDeletedEventArgs> BeforeRowsDeleted;
        public event EventHandler<DoubleClickCellEventArgs> DoubleClickCell;
        public event EventHandler<DoubleClickHeaderEventArgs> DoubleClickHeader;
        public event EventHandler<DoubleClickRowEventArgs> DoubleClickRow;
        public event EventHandler<UIElementEventArgs> MouseEnterElement;
        public event EventHandler<UIElementEventArgs> MouseLeaveElement;

        internal void RaiseBeforeRowExpanded(CancelableRowEventArgs e) => BeforeRowExpanded?.Invoke(this, e);
        internal void RaiseBeforeRowCollapsed(CancelableRowEventArgs e) => BeforeRowCollapsed?.Invoke(this, e);
        internal void RaiseAfterRowExpanded(RowEventArgs e) => AfterRowExpanded?.Invoke(this, e);
        internal void RaiseAfterRowCollapsed(RowEventArgs e) => AfterRowCollapsed?.Invoke(this, e);
        #endregion

        /// <summary>
        /// Only stored in this stub and never read when drawing, unlike Infragistics, which uses it
        /// to choose themed or classic rendering.
        /// </summary>
        public DefaultableBoolean UseOsThemes { get; set; }
        public UltraGridLayout DisplayLayout { get; }
        public Selected Selected { get; }

        public override ContextMenuStrip ContextMenuStrip
        {
            get => base.ContextMenuStrip;
            set { base.ContextMenuStrip = value; _view.ContextMenuStrip = value; }
        }

        public object DataSource
        {
            get => _dataSource;
            set { _dataSource = value; Bind(); }
        }

        public RowsCollection Rows { get { EnsureRows(); return _rows; } }

        public UltraGridRow ActiveRow
        {
            get { EnsureRows(); return _activeRow; }
            set => Activate(value, value != null && _activeCell != null && _activeCell.Row == value ? _activeCell : null, true);
        }

        public UltraGridCell ActiveCell
        {
            get { EnsureRows(); return _activeCell; }
            set => Activate(value != null ? value.Row : _activeRow, value, true);
        }

        /// <summary>The first or last top-level row a filter does not hide.</summary>
        public UltraGridRow GetRow(ChildRow child)
        {
            List<UltraGridRow> list = Rows.List.Where(r => !r.FilteredOut).ToList();
            return child == ChildRow.First ? list.FirstOrDefault() : list.LastOrDefault();
        }

        public void BeginInit() { _suspend++; }
        public void EndInit() { _suspend--; RefreshView(); }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (_rowsDirty) RefreshView();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            _caption.Text = Text;
            _caption.Visible = !string.IsNullOrEmpty(Text);
        }

        #region binding and rows
        private void Bind()
        {
            if (_dataView != null) _dataView.ListChanged -= OnListChanged;
            // Only a DataView, a DataTable or a DataSet's first table is shown here, and with no
            // child bands. Infragistics binds any IList or IListSource and shows a DataSet's
            // related tables as child bands.
            _dataView = _dataSource as DataView ?? (_dataSource as DataTable)?.DefaultView;
            if (_dataView == null && _dataSource is DataSet ds && ds.Tables.Count > 0) _dataView = ds.Tables[0].DefaultView;
            _rowObjects = new Dictionary<DataRow, UltraGridRow>();
            _groupObjects = new Dictionary<string, UltraGridGroupByRow>();
            _activeRow = null;
            _activeCell = null;
            _editedRow = null;
            Selected.Rows.List.Clear();
            if (_dataView == null)
            {
                DisplayLayout.Bands.Set();
                _rows = new RowsCollection(null);
                _rowsDirty = false;
                RefreshView();
                return;
            }
            var band = new UltraGridBand(DisplayLayout, 0, _dataView.Table.TableName);
            foreach (DataColumn c in _dataView.Table.Columns) band.Columns.Add(new UltraGridColumn(band, c.ColumnName, c.DataType));
            DisplayLayout.Bands.Set(band);
            _dataView.ListChanged += OnListChanged;
            _suspend++;
            try
            {
                InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout));
            }
            finally { _suspend--; }
            BuildRows();
            RefreshView();
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.ItemChanged && _sync > 0) return;
            if (e.ListChangedType == ListChangedType.PropertyDescriptorAdded || e.ListChangedType == ListChangedType.PropertyDescriptorDeleted)
            {
                Bind();
                return;
            }
            _rowsDirty = true;
            if (IsHandleCreated && !_refreshPosted)
            {
                _refreshPosted = true;
                BeginInvoke((MethodInvoker)(() => { _refreshPosted = false; RefreshView(); }));
            }
        }

        private void EnsureRows()
        {
            if (_rowsDirty && _dataView != null) BuildRows();
        }

        private void BuildRows()
        {
            _rowsDirty = false;
            UltraGridBand band = DisplayLayout.Bands[0];
            var objects = new Dictionary<DataRow, UltraGridRow>();
            var data = new List<UltraGridRow>();
            var fresh = new List<UltraGridRow>();
            foreach (DataRowView drv in _dataView)
            {
                if (!_rowObjects.TryGetValue(drv.Row, out UltraGridRow row))
                {
                    row = new UltraGridRow(this, band, drv);
                    fresh.Add(row);
                }
                row.ListObject = drv;
                objects[drv.Row] = row;
                data.Add(row);
            }
            _rowObjects = objects;
            foreach (UltraGridRow row in data) row.FilteredOut = !PassesFilters(row);
            var groups = new Dictionary<string, UltraGridGroupByRow>();
            _rows = Group(data, band, 0, null, "", groups);
            _groupObjects = groups;
            Selected.Rows.List.RemoveAll(r => !IsLive(r));
            if (_activeRow != null && !IsLive(_activeRow)) { _activeRow = null; _activeCell = null; }
            foreach (UltraGridRow row in fresh) InitializeRow?.Invoke(this, new InitializeRowEventArgs(row, false));
        }

        private bool IsLive(UltraGridRow row) =>
            row.IsGroupByRow ? _groupObjects.ContainsValue((UltraGridGroupByRow)row) : _rowObjects.ContainsValue(row);

        private bool PassesFilters(UltraGridRow row)
        {
            foreach (KeyValuePair<string, string> f in row.Band.Filters)
                if (row.Band.Columns.Exists(f.Key) && row.Cells[f.Key].Text != f.Value) return false;
            return true;
        }

        private RowsCollection Group(List<UltraGridRow> rows, UltraGridBand band, int level, UltraGridGroupByRow parent, string path,
            Dictionary<string, UltraGridGroupByRow> groups)
        {
            RowsCollection coll = parent != null ? parent.Rows : new RowsCollection(null);
            coll.List.Clear();
            if (level >= band.SortedColumns.Count)
            {
                foreach (UltraGridRow r in rows) coll.Add(r);
                return coll;
            }
            UltraGridColumn col = band.SortedColumns[level];
            // Group rows always come in ascending value order here. Infragistics orders them
            // descending for a group-by column whose sort indicator is descending.
            foreach (IGrouping<object, UltraGridRow> g in rows.GroupBy(r => r.Cells[col].Value).OrderBy(g => g.Key, new ValueComparer()))
            {
                string key = path + "\u0001" + col.Key + "=" + Convert.ToString(g.Key);
                if (!_groupObjects.TryGetValue(key, out UltraGridGroupByRow groupRow))
                    groupRow = new UltraGridGroupByRow(this, band, col, g.Key);
                groups[key] = groupRow;
                Group(g.ToList(), band, level + 1, groupRow, key, groups);
                groupRow.FilteredOut = groupRow.Rows.List.All(r => r.FilteredOut);
                coll.Add(groupRow);
            }
            return coll;
        }

        private class ValueComparer : IComparer<object>
        {
            public int Compare(object a, object b)
            {
                bool na = a == null || a is DBNull, nb = b == null || b is DBNull;
                if (na || nb) return na == nb ? 0 : na ? -1 : 1;
                if (a.GetType() == b.GetType() && a is IComparable c) return c.CompareTo(b);
                return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
            }
        }

        internal void OnDataShapeChanged()
        {
            _rowsDirty = true;
            RefreshView();
        }

        internal void OnLayoutChanged() { if (_sync == 0) RefreshView(); }
        internal void OnExpansionChanged() { RefreshView(); }
        #endregion

        #region view
        private void RefreshView()
        {
            if (_suspend > 0) return;
            EnsureRows();
            _box.Visible = !DisplayLayout.GroupByBox.Hidden;
            _box.Invalidate();
            _display.Clear();
            AddDisplay(_rows);

            bool fixedOn = DisplayLayout.UseFixedHeaders;
            List<UltraGridColumn> cols = ExportColumns();
            _sync++;
            try
            {
                _view.Rows.Clear();
                if (!cols.SequenceEqual(_viewColumns))
                {
                    _view.Columns.Clear();
                    _viewColumns.Clear();
                    _viewColumns.AddRange(cols);
                    foreach (UltraGridColumn c in cols)
                        _view.Columns.Add(new DataGridViewTextBoxColumn { Name = c.Key, SortMode = DataGridViewColumnSortMode.NotSortable });
                }
                bool readOnly = DisplayLayout.Override.AllowUpdate == DefaultableBoolean.False;
                for (int i = 0; i < cols.Count; i++)
                {
                    DataGridViewColumn vc = _view.Columns[i];
                    vc.HeaderText = cols[i].Header.Caption;
                    vc.Width = cols[i].Width;
                    vc.ReadOnly = readOnly;
                    vc.Frozen = fixedOn && cols[i].Header.Fixed;
                }
                if (cols.Count > 0)
                {
                    foreach (UltraGridRow r in _display)
                    {
                        int i = _view.Rows.Add(r.IsGroupByRow ? new object[cols.Count] : cols.Select(c => (object)r.Cells[c].Text).ToArray());
                        _view.Rows[i].Tag = r;
                    }
                }
                SyncViewCurrent();
            }
            finally { _sync--; }
            _view.Invalidate();
        }

        /// <summary>The visible columns of band 0 in shown order (fixed columns first).</summary>
        internal List<UltraGridColumn> ExportColumns()
        {
            EnsureRows();
            bool fixedOn = DisplayLayout.UseFixedHeaders;
            return DisplayLayout.Bands.Count == 0 ? new List<UltraGridColumn>() :
                DisplayLayout.Bands[0].Columns.Cast<UltraGridColumn>().Where(c => !c.Hidden)
                    .OrderBy(c => fixedOn && c.Header.Fixed ? 0 : 1).ToList();
        }

        private void AddDisplay(RowsCollection rows)
        {
            foreach (UltraGridRow r in rows.List)
            {
                if (r.FilteredOut) continue;
                _display.Add(r);
                if (r is UltraGridGroupByRow g && g.Expanded) AddDisplay(g.Rows);
            }
        }

        private void SyncViewCurrent()
        {
            _sync++;
            try
            {
                int ri = _activeRow == null ? -1 : _display.IndexOf(_activeRow);
                if (ri < 0 || _viewColumns.Count == 0)
                {
                    _view.CurrentCell = null;
                    return;
                }
                int ci = _activeCell != null ? _viewColumns.IndexOf(_activeCell.Column) : -1;
                if (ci < 0) ci = _view.CurrentCell != null ? _view.CurrentCell.ColumnIndex : 0;
                _view.CurrentCell = _view[ci, ri];
            }
            finally
            {
                // Moving the view's current cell clears its selection; the selected rows stay selected.
                _view.ClearSelection();
                foreach (UltraGridRow r in Selected.Rows.List)
                {
                    int i = _display.IndexOf(r);
                    if (i >= 0) _view.Rows[i].Selected = true;
                }
                _sync--;
            }
        }

        internal void Activate(UltraGridRow row, UltraGridCell cell, bool moveView)
        {
            EnsureRows();
            bool rowChanges = row != _activeRow;
            if (rowChanges && row != null) BeforeRowActivate?.Invoke(this, new RowEventArgs(row));
            if (cell != _activeCell && cell != null)
            {
                var ce = new CancelableCellEventArgs(cell);
                BeforeCellActivate?.Invoke(this, ce);
                if (ce.Cancel) cell = null;
            }
            bool cellChanges = cell != _activeCell;
            if (rowChanges) CommitRowUpdate();
            _activeRow = row;
            _activeCell = cell;
            if (moveView)
            {
                bool expanded = false;
                for (UltraGridRow p = row?.ParentRow; p != null; p = p.ParentRow)
                    if (!p.Expanded) { p.Expanded = true; expanded = true; }
                if (!expanded) SyncViewCurrent();
            }
            if (rowChanges && row != null) AfterRowActivate?.Invoke(this, EventArgs.Empty);
            if (cellChanges && cell != null) AfterCellActivate?.Invoke(this, EventArgs.Empty);
        }

        private void CommitRowUpdate()
        {
            UltraGridRow row = _editedRow;
            _editedRow = null;
            if (row == null) return;
            var e = new CancelableRowEventArgs(row);
            BeforeRowUpdate?.Invoke(this, e);
            if (e.Cancel)
            {
                row.RowView.Row.RejectChanges();
                AfterRowCancelUpdate?.Invoke(this, new RowEventArgs(row));
                OnDataShapeChanged();
            }
            else AfterRowUpdate?.Invoke(this, new RowEventArgs(row));
        }

        internal void SetRowSelected(UltraGridRow row, bool value)
        {
            EnsureRows();
            if (Selected.Rows.Contains(row) == value) return;
            var before = new BeforeSelectChangeEventArgs(typeof(UltraGridRow));
            BeforeSelectChange?.Invoke(this, before);
            if (before.Cancel) return;
            if (value) Selected.Rows.List.Add(row); else Selected.Rows.List.Remove(row);
            int i = _display.IndexOf(row);
            if (i >= 0)
            {
                _sync++;
                try { _view.Rows[i].Selected = value; } finally { _sync--; }
            }
            AfterSelectChange?.Invoke(this, new AfterSelectChangeEventArgs(typeof(UltraGridRow)));
        }

        internal bool IsCellInEditMode(UltraGridCell cell) =>
            _view.IsCurrentCellInEditMode && cell == _activeCell;

        private UltraGridRow DisplayRow(int index) => index >= 0 && index < _display.Count ? _display[index] : null;

        private UltraGridCell DisplayCell(int row, int col)
        {
            UltraGridRow r = DisplayRow(row);
            return r == null || r.IsGroupByRow || col < 0 || col >= _viewColumns.Count ? null : r.Cells[_viewColumns[col]];
        }

        /// <summary>
        /// Only these seven actions do anything in this stub, and every other action returns false.
        /// Infragistics carries out its whole action list.
        /// </summary>
        public bool PerformAction(UltraGridAction action)
        {
            EnsureRows();
            DataGridViewCell cur = _view.CurrentCell;
            int r = cur?.RowIndex ?? -1, c = cur?.ColumnIndex ?? 0;
            switch (action)
            {
                case UltraGridAction.EnterEditMode:
                    return DisplayLayout.Override.AllowUpdate != DefaultableBoolean.False && cur != null && _view.BeginEdit(true);
                case UltraGridAction.ExitEditMode:
                    return _view.IsCurrentCellInEditMode && _view.EndEdit();
                case UltraGridAction.AboveCell:
                    return MoveTo(r - 1, c);
                case UltraGridAction.BelowCell:
                    return MoveTo(r + 1, c);
                case UltraGridAction.NextCellByTab:
                    return c + 1 < _viewColumns.Count ? MoveTo(r, c + 1) : MoveTo(r + 1, 0);
                case UltraGridAction.PrevCellByTab:
                    return c > 0 ? MoveTo(r, c - 1) : MoveTo(r - 1, _viewColumns.Count - 1);
                case UltraGridAction.Copy:
                    return Copy();
            }
            return false;
        }

        private bool MoveTo(int row, int col)
        {
            if (row < 0 || row >= _display.Count || col < 0 || col >= _viewColumns.Count) return false;
            UltraGridRow r = _display[row];
            Activate(r, r.IsGroupByRow ? null : r.Cells[_viewColumns[col]], false);
            SyncViewCurrent();
            return true;
        }

        /// <summary>Copies the selected rows, else the selected cells, else the active cell, as tab-separated text with the column captions.</summary>
        private bool Copy()
        {
            if ((DisplayLayout.Override.AllowMultiCellOperations & AllowMultiCellOperation.Copy) == 0) return false;
            var sb = new StringBuilder();
            List<UltraGridRow> rows = Selected.Rows.List.Where(r => !r.IsGroupByRow).ToList();
            List<UltraGridColumn> cols = _viewColumns.ToList();
            if (rows.Count == 0)
            {
                List<DataGridViewCell> cells = _view.SelectedCells.Cast<DataGridViewCell>().Where(x => DisplayCell(x.RowIndex, x.ColumnIndex) != null).ToList();
                if (cells.Count == 0 && _activeCell != null && _viewColumns.Contains(_activeCell.Column))
                {
                    rows.Add(_activeCell.Row);
                    cols = new List<UltraGridColumn> { _activeCell.Column };
                }
                else if (cells.Count > 0)
                {
                    rows = cells.Select(x => x.RowIndex).Distinct().OrderBy(i => i).Select(i => _display[i]).ToList();
                    cols = cells.Select(x => x.ColumnIndex).Distinct().OrderBy(i => i).Select(i => _viewColumns[i]).ToList();
                }
            }
            if (rows.Count == 0) return false;
            sb.Append(string.Join("\t", cols.Select(c => c.Header.Caption))).Append("\r\n");
            foreach (UltraGridRow row in rows)
                sb.Append(string.Join("\t", cols.Select(c => row.Cells[c].Text))).Append("\r\n");
            Clipboard.SetDataObject(sb.ToString(), true);
            return true;
        }
        #endregion

        #region view events
        private void WireView()
        {
            _view.CellPainting += View_CellPainting;
            _view.RowPostPaint += View_RowPostPaint;
            _view.CurrentCellChanged += (s, e) =>
            {
                if (_sync > 0 || _view.CurrentCell == null) return;
                UltraGridRow row = DisplayRow(_view.CurrentCell.RowIndex);
                if (row != null) Activate(row, DisplayCell(_view.CurrentCell.RowIndex, _view.CurrentCell.ColumnIndex), false);
            };
            _view.SelectionChanged += (s, e) =>
            {
                if (_sync > 0) return;
                List<UltraGridRow> rows = _view.SelectedRows.Cast<DataGridViewRow>().OrderBy(r => r.Index).Select(r => DisplayRow(r.Index)).Where(r => r != null).ToList();
                if (rows.SequenceEqual(Selected.Rows.List)) return;
                var before = new BeforeSelectChangeEventArgs(typeof(UltraGridRow));
                BeforeSelectChange?.Invoke(this, before);
                if (before.Cancel) return;
                Selected.Rows.List.Clear();
                Selected.Rows.List.AddRange(rows);
                AfterSelectChange?.Invoke(this, new AfterSelectChangeEventArgs(typeof(UltraGridRow)));
            };
            _view.CellValueChanged += View_CellValueChanged;
            _view.CurrentCellDirtyStateChanged += (s, e) =>
            {
                if (_view.IsCurrentCellDirty && _activeCell != null) CellChange?.Invoke(this, new CellEventArgs(_activeCell));
            };
            _view.CellEndEdit += (s, e) =>
            {
                UltraGridCell cell = DisplayCell(e.RowIndex, e.ColumnIndex);
                if (cell == null || Equals(_view[e.ColumnIndex, e.RowIndex].Value, cell.Text)) return;
                // The Cancel flag set by a BeforeCellCancelUpdate handler is never read here. In
                // Infragistics, cancelling it keeps the edit instead of discarding it.
                BeforeCellCancelUpdate?.Invoke(this, new CancelableCellEventArgs(cell));
                AfterCellCancelUpdate?.Invoke(this, new CellEventArgs(cell));
            };
            _view.MouseClick += View_MouseClick;
            _view.MouseDoubleClick += View_MouseDoubleClick;
            _view.CellMouseEnter += (s, e) => { UIElement el = ElementAt(e.RowIndex, e.ColumnIndex); if (el != null) MouseEnterElement?.Invoke(this, new UIElementEventArgs(el)); };
            _view.CellMouseLeave += (s, e) => { UIElement el = ElementAt(e.RowIndex, e.ColumnIndex); if (el != null) MouseLeaveElement?.Invoke(this, new UIElementEventArgs(el)); };
            _view.MouseMove += View_MouseMove;
            _view.MouseUp += (s, e) => { _dragColumn = null; OnMouseUp(Translate(e)); };
            _view.MouseDown += View_MouseDown;
            _view.Click += (s, e) => OnClick(e);
            _view.DoubleClick += (s, e) => OnDoubleClick(e);
            _view.KeyPress += (s, e) => OnKeyPress(e);
            _view.KeyUp += (s, e) => OnKeyUp(e);
            _view.GotFocus += (s, e) => OnGotFocus(e);
            _view.Paint += (s, e) => OnPaint(e);
        }

        private MouseEventArgs Translate(MouseEventArgs e) => new MouseEventArgs(e.Button, e.Clicks, e.X + _view.Left, e.Y + _view.Top, e.Delta);

        internal void ForwardKeyDown(KeyEventArgs e) { OnKeyDown(e); }

        private void View_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (_sync > 0) return;
            UltraGridCell cell = DisplayCell(e.RowIndex, e.ColumnIndex);
            if (cell == null) return;
            string text = Convert.ToString(_view[e.ColumnIndex, e.RowIndex].Value);
            object value;
            try
            {
                value = text.Length == 0 ? DBNull.Value : Convert.ChangeType(text, cell.Column.DataType);
            }
            catch (Exception) { value = null; }
            var before = new BeforeCellUpdateEventArgs(cell);
            if (value == null) before.Cancel = true; else BeforeCellUpdate?.Invoke(this, before);
            _sync++;
            try
            {
                if (!before.Cancel)
                {
                    cell.Value = value;
                    _editedRow = cell.Row;
                }
                _view[e.ColumnIndex, e.RowIndex].Value = cell.Text;
            }
            finally { _sync--; }
            if (!before.Cancel) AfterCellUpdate?.Invoke(this, new CellEventArgs(cell));
        }

        private Rectangle HeaderIconRect(int col, int slot)
        {
            Rectangle r = _view.GetCellDisplayRectangle(col, -1, false);
            return new Rectangle(r.Right - IconWidth * (slot + 1) - 2, r.Top + (r.Height - IconWidth) / 2, IconWidth, IconWidth);
        }

        private bool FilterOn => DisplayLayout.Override.AllowRowFiltering == DefaultableBoolean.True;

        internal void View_MouseDown(object sender, MouseEventArgs e)
        {
            OnMouseDown(Translate(e));
            DataGridView.HitTestInfo hit = _view.HitTest(e.X, e.Y);
            if (e.Button != MouseButtons.Left || hit.Type != DataGridViewHitTestType.ColumnHeader || hit.ColumnIndex < 0) return;
            UltraGridColumn col = _viewColumns[hit.ColumnIndex];
            Point p = e.Location;
            if (FilterOn && HeaderIconRect(hit.ColumnIndex, 0).Contains(p)) { ShowFilterList(col, p); return; }
            if (DisplayLayout.UseFixedHeaders && HeaderIconRect(hit.ColumnIndex, FilterOn ? 1 : 0).Contains(p))
            {
                col.Header.Fixed = !col.Header.Fixed;
                return;
            }
            _dragColumn = col;
            _dragStart = p;
        }

        private void View_MouseMove(object sender, MouseEventArgs e)
        {
            OnMouseMove(Translate(e));
            if (_dragColumn == null || e.Button != MouseButtons.Left) return;
            if (Math.Abs(e.X - _dragStart.X) + Math.Abs(e.Y - _dragStart.Y) < 6) return;
            UltraGridColumn col = _dragColumn;
            _dragColumn = null;
            if (_box.Visible && DisplayLayout.Override.AllowGroupBy != DefaultableBoolean.False)
                _view.DoDragDrop(col, DragDropEffects.Move);
        }

        private void ShowFilterList(UltraGridColumn col, Point p)
        {
            UltraGridBand band = col.Band;
            var menu = new ContextMenuStrip();
            menu.Items.Add("(All)", null, (s, e) => { band.Filters.Remove(col.Key); OnDataShapeChanged(); });
            foreach (string text in _rowObjects.Values.Select(r => r.Cells[col].Text).Distinct().OrderBy(t => t))
            {
                var item = new ToolStripMenuItem(text.Length == 0 ? "(Blanks)" : text) { Checked = band.Filters.TryGetValue(col.Key, out string f) && f == text };
                item.Click += (s, e) => { band.Filters[col.Key] = text; OnDataShapeChanged(); };
                menu.Items.Add(item);
            }
            menu.Show(_view, p);
        }

        private void View_MouseClick(object sender, MouseEventArgs e)
        {
            DataGridView.HitTestInfo hit = _view.HitTest(e.X, e.Y);
            if (hit.Type != DataGridViewHitTestType.Cell || !(DisplayRow(hit.RowIndex) is UltraGridGroupByRow g)) return;
            int left = _view.RowHeadersWidth + g.Depth * 16;
            if (e.X >= left && e.X < left + 16) g.Expanded = !g.Expanded;
        }

        private void View_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            DataGridView.HitTestInfo hit = _view.HitTest(e.X, e.Y);
            if (hit.Type == DataGridViewHitTestType.ColumnHeader && hit.ColumnIndex >= 0)
            {
                DoubleClickHeader?.Invoke(this, new DoubleClickHeaderEventArgs(_viewColumns[hit.ColumnIndex].Header));
                return;
            }
            UltraGridRow row = hit.Type == DataGridViewHitTestType.Cell ? DisplayRow(hit.RowIndex) : null;
            if (row == null) return;
            UltraGridCell cell = DisplayCell(hit.RowIndex, hit.ColumnIndex);
            if (cell != null) DoubleClickCell?.Invoke(this, new DoubleClickCellEventArgs(cell));
            DoubleClickRow?.Invoke(this, new DoubleClickRowEventArgs(row));
            if (row.IsGroupByRow) row.Expanded = !row.Expanded;
        }

        private void View_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            UltraGridLayout layout = DisplayLayout;
            UltraGridOverride ov = layout.Override;
            if (e.RowIndex == -1 && e.ColumnIndex >= 0)
            {
                UltraGridColumn col = _viewColumns[e.ColumnIndex];
                bool isFixed = layout.UseFixedHeaders && col.Header.Fixed;
                Appearance app = isFixed ? ov.FixedHeaderAppearance : ov.HeaderAppearance;
                e.CellStyle.BackColor = Pick(app.BackColor, SystemColors.Control);
                e.CellStyle.ForeColor = Pick(app.ForeColor, SystemColors.ControlText);
                e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
                if (FilterOn) DrawIcon(e.Graphics, HeaderIconRect(e.ColumnIndex, 0), "\u25BC", col.Band.Filters.ContainsKey(col.Key));
                if (layout.UseFixedHeaders) DrawIcon(e.Graphics, HeaderIconRect(e.ColumnIndex, FilterOn ? 1 : 0), "\u2020", isFixed);
                e.Handled = true;
                return;
            }
            if (e.RowIndex == -1) return;
            UltraGridRow row = DisplayRow(e.RowIndex);
            if (row == null) return;
            if (e.ColumnIndex == -1)
            {
                e.CellStyle.BackColor = Pick(ov.RowSelectorAppearance.BackColor, SystemColors.Control);
                return;
            }
            if (row.IsGroupByRow)
            {
                using (var b = new SolidBrush(Color.FromArgb(230, 230, 240))) e.Graphics.FillRectangle(b, e.CellBounds);
                using (var p = new Pen(Color.Gray)) e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right, e.CellBounds.Bottom - 1);
                e.Handled = true;
                return;
            }
            UltraGridColumn c = _viewColumns[e.ColumnIndex];
            Appearance cellApp = layout.UseFixedHeaders && c.Header.Fixed ? ov.FixedCellAppearance
                : c.Band.Filters.ContainsKey(c.Key) ? ov.FilteredInCellAppearance : ov.RowAppearance;
            if (!cellApp.BackColor.IsEmpty && !_view.Rows[e.RowIndex].Selected) e.CellStyle.BackColor = cellApp.BackColor;
            if (!cellApp.ForeColor.IsEmpty) e.CellStyle.ForeColor = cellApp.ForeColor;
            if (ov.MergedCellStyle == MergedCellStyle.Always)
            {
                UltraGridCell[] merged = row.Cells[c].GetMergedCells();
                if (merged != null && merged[0] != row.Cells[c])
                {
                    e.PaintBackground(e.ClipBounds, false);
                    e.Handled = true;
                }
            }
        }

        private static Color Pick(Color c, Color fallback) => c.IsEmpty ? fallback : c;

        private void DrawIcon(Graphics g, Rectangle r, string glyph, bool active)
        {
            using (var b = new SolidBrush(active ? Color.Blue : Color.DimGray))
            using (var f = new Font(Font.FontFamily, 7f))
                g.DrawString(glyph, f, b, r, new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center });
        }

        private void View_RowPostPaint(object sender, DataGridViewRowPostPaintEventArgs e)
        {
            if (!(DisplayRow(e.RowIndex) is UltraGridGroupByRow g)) return;
            int left = _view.RowHeadersWidth + g.Depth * 16;
            var box = new Rectangle(left + 2, e.RowBounds.Top + (e.RowBounds.Height - 9) / 2, 9, 9);
            e.Graphics.FillRectangle(Brushes.White, box);
            e.Graphics.DrawRectangle(Pens.Gray, box);
            e.Graphics.DrawLine(Pens.Black, box.Left + 2, box.Top + 4, box.Right - 2, box.Top + 4);
            if (!g.Expanded) e.Graphics.DrawLine(Pens.Black, box.Left + 4, box.Top + 2, box.Left + 4, box.Bottom - 2);
            TextRenderer.DrawText(e.Graphics, g.Description, Font,
                new Rectangle(left + 16, e.RowBounds.Top, Math.Max(0, _view.ClientSize.Width - left - 16), e.RowBounds.Height),
                ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
        }

        /// <summary>The element tree at a cell or header: grid, row, cell (or header), text.</summary>
        internal UIElement ElementAt(int rowIndex, int colIndex)
        {
            var root = new UltraGridUIElement(this);
            if (colIndex < 0 || colIndex >= _viewColumns.Count) return null;
            Rectangle r = _view.GetCellDisplayRectangle(colIndex, rowIndex, false);
            r.Offset(_view.Left, _view.Top);
            if (rowIndex == -1)
                return new TextUIElement(new HeaderUIElement(root, r, _viewColumns[colIndex].Header), r);
            UltraGridRow row = DisplayRow(rowIndex);
            if (row == null) return null;
            var rowEl = new RowUIElement(root, r, row);
            UltraGridCell cell = DisplayCell(rowIndex, colIndex);
            return cell == null ? rowEl : new TextUIElement(new CellUIElement(rowEl, r, cell), r);
        }

        internal UIElement ElementFromPoint(Point point)
        {
            DataGridView.HitTestInfo hit = _view.HitTest(point.X - _view.Left, point.Y - _view.Top);
            if (hit.Type == DataGridViewHitTestType.ColumnHeader || hit.Type == DataGridViewHitTestType.Cell)
                return ElementAt(hit.RowIndex, hit.ColumnIndex);
            return ClientRectangle.Contains(point) ? new UltraGridUIElement(this) : null;
        }
        #endregion

        /// <summary>Grouped column buttons, or the prompt; takes column headers dropped on it.</summary>
        private class GroupByBoxPanel : Panel
        {
            private readonly UltraGrid _grid;
            private readonly List<KeyValuePair<Rectangle, UltraGridColumn>> _buttons = new List<KeyValuePair<Rectangle, UltraGridColumn>>();

            public GroupByBoxPanel(UltraGrid grid)
            {
                _grid = grid;
                AllowDrop = true;
                BackColor = SystemColors.ControlDark;
                DoubleBuffered = true;
            }

            protected override void OnPaint(PaintEventArgs e)
            {
                base.OnPaint(e);
                _buttons.Clear();
                UltraGridLayout layout = _grid.DisplayLayout;
                if (layout.Bands.Count == 0 || layout.Bands[0].SortedColumns.Count == 0)
                {
                    Color fore = layout.GroupByBox.PromptAppearance.ForeColor;
                    TextRenderer.DrawText(e.Graphics, layout.GroupByBox.Prompt, Font, new Rectangle(6, 0, Width - 6, Height),
                        fore.IsEmpty ? SystemColors.GrayText : fore, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
                    return;
                }
                int x = 6;
                foreach (UltraGridColumn c in layout.Bands[0].SortedColumns)
                {
                    Size s = TextRenderer.MeasureText(c.Header.Caption, Font);
                    var r = new Rectangle(x, 5, s.Width + 12, Height - 10);
                    e.Graphics.FillRectangle(SystemBrushes.Control, r);
                    e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, r);
                    TextRenderer.DrawText(e.Graphics, c.Header.Caption, Font, r, SystemColors.ControlText, TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter);
                    _buttons.Add(new KeyValuePair<Rectangle, UltraGridColumn>(r, c));
                    x = r.Right + 8;
                }
            }

            /// <summary>A click on a grouped column's button ungroups it.</summary>
            protected override void OnMouseClick(MouseEventArgs e)
            {
                base.OnMouseClick(e);
                foreach (KeyValuePair<Rectangle, UltraGridColumn> b in _buttons.ToList())
                    if (b.Key.Contains(e.Location)) b.Value.Band.SortedColumns.Remove(b.Value);
            }

            protected override void OnDragEnter(DragEventArgs e)
            {
                base.OnDragEnter(e);
                e.Effect = e.Data.GetDataPresent(typeof(UltraGridColumn)) &&
                           _grid.DisplayLayout.Override.AllowGroupBy != DefaultableBoolean.False ? DragDropEffects.Move : DragDropEffects.None;
            }

            protected override void OnDragDrop(DragEventArgs e)
            {
                base.OnDragDrop(e);
                if (e.Data.GetData(typeof(UltraGridColumn)) is UltraGridColumn c) c.Band.SortedColumns.Add(c, false, true);
            }
        }

        /// <summary>The inner view; the grid sees its keys first so the host's KeyDown handling comes before the view's own.</summary>
        internal class GridView : DataGridView
        {
            private readonly UltraGrid _grid;

            public GridView(UltraGrid grid)
            {
                _grid = grid;
                AllowUserToAddRows = false;
                AllowUserToDeleteRows = false;
                AllowUserToResizeRows = false;
                SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
                MultiSelect = true;
                RowHeadersWidth = 24;
                BackgroundColor = SystemColors.Window;
                EnableHeadersVisualStyles = false;
            }

            /// <summary>A right click leaves the current cell and the selection alone (the grid's host decides).</summary>
            protected override void OnMouseDown(MouseEventArgs e)
            {
                if (e.Button == MouseButtons.Right) _grid.View_MouseDown(this, e);
                else base.OnMouseDown(e);
            }

            protected override void OnKeyDown(KeyEventArgs e)
            {
                _grid.ForwardKeyDown(e);
                if (!e.Handled) base.OnKeyDown(e);
            }

            protected override bool ProcessDialogKey(Keys keyData)
            {
                if ((keyData & Keys.KeyCode) == Keys.Enter && !IsCurrentCellInEditMode)
                {
                    var e = new KeyEventArgs(keyData);
                    _grid.ForwardKeyDown(e);
                    if (e.Handled) return true;
                }
                return base.ProcessDialogKey(keyData);
            }

            protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
            {
                base.OnColumnWidthChanged(e);
                int i = e.Column.Index;
                if (i >= 0 && i < _grid._viewColumns.Count && _grid._sync == 0)
                {
                    _grid._sync++;
                    try { _grid._viewColumns[i].Width = e.Column.Width; } finally { _grid._sync--; }
                }
            }
        }
    }

    public class UltraGridUIElement : UIElement
    {
        private readonly UltraGrid _grid;
        public UltraGridUIElement(UltraGrid grid) : base(null, grid.ClientRectangle, grid) { _grid = grid; }
        public override UIElement ElementFromPoint(Point point) => _grid.ElementFromPoint(point);
    }

    public class HeaderUIElement : UIElement
    {
        public HeaderUIElement(UIElement parent, Rectangle rect, ColumnHeader header) : base(parent, rect, header, header.Column) { SelectableItem = header; }
        public object SelectableItem { get; }
    }

    public class RowUIElement : UIElement
    {
        public RowUIElement(UIElement parent, Rectangle rect, UltraGridRow row) : base(parent, rect, row) { }
    }

    public class CellUIElement : UIElement
    {
        public CellUIElement(UIElement parent, Rectangle rect, UltraGridCell cell) : base(parent, rect, cell, cell.Column) { }
    }
}
