// STAND-IN for the commercial Infragistics editors, button, tab page, toolbars manager, dock manager and
// explorer bar, as far as 015 and 005 use them: the numeric editor shows its formatted value; the
// toolbar and dock areas are WinForms panels docked where the designer code places them, and a
// docking area finds its pane group through its dock manager.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    /// <summary>
    /// UltraButton derives from the WinForms Button in this stub, while Infragistics builds its
    /// UltraButton on its own control base, so Button members and behaviour here come from
    /// WinForms.
    /// </summary>
    public class UltraButton : Button
    {
    }
}

namespace Infragistics.Win.UltraWinEditors
{
    /// <summary>
    /// UltraTextEditor is a plain WinForms TextBox in this stub, unlike Infragistics, whose editor
    /// is an Infragistics control with its own editor buttons and appearances.
    /// </summary>
    public class UltraTextEditor : TextBox
    {
    }

    public class UltraComboEditor : ComboBox
    {
    }

    /// <summary>Shows Value with FormatString; PromptChar fills an empty value.</summary>
    public class UltraNumericEditor : Control, ISupportInitialize
    {
        private object _value = 0;

        public UltraNumericEditor()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public Appearance Appearance { get; set; } = new Appearance();
        public string FormatString { get; set; } = "";
        public char PromptChar { get; set; } = '_';
        public bool ReadOnly { get; set; }

        public object Value
        {
            get => _value;
            set { _value = value; Invalidate(); }
        }

        public override string Text
        {
            get
            {
                if (_value == null || _value is DBNull) return new string(PromptChar, 1);
                return _value is IFormattable f ? f.ToString(FormatString, null) : _value.ToString();
            }
            set => Value = decimal.Parse(value);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Color fore = Enabled ? (Appearance.ForeColor.IsEmpty ? ForeColor : Appearance.ForeColor) : SystemColors.GrayText;
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, fore, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }
    }
}

namespace Infragistics.Win.UltraWinTabControl
{
    public class UltraTab
    {
        public string Text { get; set; } = "";
    }

    public class UltraTabPageControl : Panel
    {
        public UltraTab Tab { get; } = new UltraTab();
    }
}

namespace Infragistics.Win.UltraWinToolbars
{
    public enum DockedPosition { Left, Right, Top, Bottom }

    public class SharedProps
    {
        public string Caption { get; set; } = "";
    }

    public class ToolBase
    {
        public ToolBase(string key) { Key = key; }
        public string Key { get; }
        public SharedProps SharedProps { get; } = new SharedProps();
    }

    /// <summary>
    /// This collection has no Add, so every tool list stays empty in this stub, while the
    /// Infragistics ToolsCollection lets tools be added.
    /// </summary>
    public class ToolsCollection : IEnumerable
    {
        private readonly List<ToolBase> _tools = new List<ToolBase>();
        public int Count => _tools.Count;
        public IEnumerator GetEnumerator() => _tools.GetEnumerator();
    }

    public class PopupMenuTool : ToolBase
    {
        public PopupMenuTool(string key) : base(key) { }
        public ToolsCollection Tools { get; } = new ToolsCollection();
    }

    public class UltraToolbarBase
    {
        public UltraToolbarBase(string key) { Key = key; Text = key; }
        public string Key { get; }
        public string Text { get; set; }
        public ToolsCollection Tools { get; } = new ToolsCollection();
    }

    public class UltraToolbar : UltraToolbarBase
    {
        public UltraToolbar(string key) : base(key) { }
    }

    public class ToolbarsCollection : IEnumerable
    {
        private readonly List<UltraToolbar> _toolbars = new List<UltraToolbar>();
        public int Count => _toolbars.Count;
        public IEnumerator GetEnumerator() => _toolbars.GetEnumerator();
    }

    public class UltraToolbarsManager : Component, ISupportInitialize
    {
        public UltraToolbarsManager() { }
        public UltraToolbarsManager(IContainer container) { container?.Add(this); }
        public Control DockWithinContainer { get; set; }
        public ToolbarsCollection Toolbars { get; } = new ToolbarsCollection();
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>The strip along one edge of the container where its toolbars dock.</summary>
    public class UltraToolbarsDockArea : Control
    {
        private DockedPosition _position;

        public UltraToolbarsManager ToolbarsManager { get; set; }

        public DockedPosition DockedPosition
        {
            get => _position;
            set
            {
                _position = value;
                Dock = value == DockedPosition.Left ? DockStyle.Left : value == DockedPosition.Right ? DockStyle.Right
                    : value == DockedPosition.Top ? DockStyle.Top : DockStyle.Bottom;
            }
        }
    }
}

namespace Infragistics.Win.UltraWinDock
{
    /// <summary>
    /// Only three locations are declared here, while the Infragistics enum also has DockedLeft and
    /// DockedBottom.
    /// </summary>
    public enum DockedLocation { Floating, DockedRight, DockedTop }

    public class DockablePaneBase
    {
        public string Key { get; set; } = "";
        public string Text { get; set; } = "";
        public Size Size { get; set; }
    }

    public class DockablePanesCollection : IEnumerable
    {
        private readonly List<DockablePaneBase> _panes = new List<DockablePaneBase>();
        public int Count => _panes.Count;
        public void AddRange(DockablePaneBase[] panes) { _panes.AddRange(panes); }
        public IEnumerator GetEnumerator() => _panes.GetEnumerator();
    }

    public class DockableGroupPane : DockablePaneBase
    {
        public DockablePanesCollection Panes { get; } = new DockablePanesCollection();
    }

    public class DockAreaPane : DockableGroupPane
    {
        public DockAreaPane(DockedLocation location, Guid id) { DockedLocation = location; Id = id; }
        public DockedLocation DockedLocation { get; }
        public Guid Id { get; }
        public Guid DockedBefore { get; set; }
        public Point FloatingLocation { get; set; }
    }

    public class DockableControlPane : DockablePaneBase
    {
        /// <summary>
        /// This stub keeps only id and ignores floatingParentId, floatingIndex, dockedParentId and
        /// dockedIndex, which Infragistics uses to place the pane in its floating and docked parent
        /// groups.
        /// </summary>
        public DockableControlPane(Guid id, Guid floatingParentId, int floatingIndex, Guid dockedParentId, int dockedIndex) { Id = id; }
        public Guid Id { get; }
        public Control Control { get; set; }
        public Size FlyoutSize { get; set; }
        public Rectangle OriginalControlBounds { get; set; }
    }

    public class DockAreasCollection : IEnumerable
    {
        private readonly List<DockAreaPane> _areas = new List<DockAreaPane>();
        public int Count => _areas.Count;
        public void AddRange(DockAreaPane[] areas) { _areas.AddRange(areas); }
        public IEnumerator GetEnumerator() => _areas.GetEnumerator();
    }

    public class UltraDockManager : Component, ISupportInitialize
    {
        public UltraDockManager() { }
        public UltraDockManager(IContainer container) { container?.Add(this); }
        public DockAreasCollection DockAreas { get; } = new DockAreasCollection();
        public Control HostControl { get; set; }
        public bool ShowCloseButton { get; set; }
        public bool ShowDisabledButtons { get; set; }
        public bool SupportThemes { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UnpinnedTabArea : Panel
    {
        public UltraDockManager Owner { get; set; }
    }

    /// <summary>The fly-out of unpinned panes: no pane is ever unpinned here, so it stays hidden.</summary>
    public class AutoHideControl : Panel
    {
        public AutoHideControl() { Visible = false; }
        public UltraDockManager Owner { get; set; }
    }

    public class DockableWindow : Panel
    {
        public UltraDockManager Owner { get; set; }
    }

    /// <summary>The area a dock area pane's controls are placed in.</summary>
    public class WindowDockingArea : Panel
    {
        public UltraDockManager Owner { get; set; }

        /// <summary>The dock area pane whose control this area holds (an empty group when it holds none).</summary>
        public DockableGroupPane Pane
        {
            get
            {
                if (Owner != null)
                    foreach (DockAreaPane area in Owner.DockAreas)
                        foreach (DockablePaneBase p in area.Panes)
                            if (p is DockableControlPane cp && cp.Control != null && Contains(cp.Control)) return area;
                return new DockableGroupPane();
            }
        }
    }
}

namespace Infragistics.Win.UltraWinExplorerBar
{
    public enum ItemDragStyle { None }

    public class UltraExplorerBarItem
    {
        public UltraExplorerBarItem(string key) { Key = key; Text = key; }
        public string Key { get; }
        public string Text { get; set; }
    }

    public class UltraExplorerBarItemsCollection
    {
        private readonly List<UltraExplorerBarItem> _items = new List<UltraExplorerBarItem>();
        public int Count => _items.Count;
        public UltraExplorerBarItem Item(int index) => _items[index];
    }

    public class UltraExplorerBarGroup
    {
        public UltraExplorerBarGroup(string key) { Key = key; Text = key; }
        public string Key { get; }
        public string Text { get; set; }
        public UltraExplorerBarItemsCollection Items { get; } = new UltraExplorerBarItemsCollection();
        public bool Expanded { get; set; }
    }

    public class UltraExplorerBarGroupsCollection
    {
        private readonly List<UltraExplorerBarGroup> _groups = new List<UltraExplorerBarGroup>();
        public int Count => _groups.Count;
        public UltraExplorerBarGroup Item(int index) => _groups[index];
        public void ExpandAll() { foreach (var g in _groups) g.Expanded = true; }
    }

    public class GroupSettings
    {
        public DefaultableBoolean AllowDrag { get; set; }
        public DefaultableBoolean AllowEdit { get; set; }
        public DefaultableBoolean AllowItemDrop { get; set; }
    }

    public class ItemSettings
    {
        public ItemDragStyle AllowDragCopy { get; set; }
        public ItemDragStyle AllowDragMove { get; set; }
        public DefaultableBoolean AllowEdit { get; set; }
        public DefaultableBoolean UseDefaultImage { get; set; }
        public int MaxLines { get; set; }
    }

    /// <summary>A list of groups of items; 005 only translates their texts and sets the drag/edit switches.</summary>
    public class UltraExplorerBar : Control
    {
        public UltraExplorerBarGroupsCollection Groups { get; } = new UltraExplorerBarGroupsCollection();
        public GroupSettings GroupSettings { get; } = new GroupSettings();
        public ItemSettings ItemSettings { get; } = new ItemSettings();
        public bool ShowDefaultContextMenu { get; set; } = true;
    }
}
