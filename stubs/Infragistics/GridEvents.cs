// STAND-IN for the event argument types of the commercial Infragistics UltraWinGrid that 015 handles,
// creates or passes on.
using System;
using System.ComponentModel;
using System.Drawing.Printing;

namespace Infragistics.Win.UltraWinGrid
{
    public class InitializeLayoutEventArgs : EventArgs
    {
        public InitializeLayoutEventArgs(UltraGridLayout layout) { Layout = layout; }
        public UltraGridLayout Layout { get; }
    }

    public class InitializeRowEventArgs : EventArgs
    {
        public InitializeRowEventArgs(UltraGridRow row, bool reInitialize) { Row = row; ReInitialize = reInitialize; }
        public UltraGridRow Row { get; }
        public bool ReInitialize { get; }
    }

    /// <summary>
    /// This stub carries no data, while the Infragistics arguments give the group-by row being
    /// initialized and whether it is being reinitialized.
    /// </summary>
    public class InitializeGroupByRowEventArgs : EventArgs { }

    public class InitializeTemplateAddRowEventArgs : EventArgs
    {
        public InitializeTemplateAddRowEventArgs(UltraGridRow templateAddRow) { TemplateAddRow = templateAddRow; }
        public UltraGridRow TemplateAddRow { get; }
    }

    public class CellEventArgs : EventArgs
    {
        public CellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class RowEventArgs : EventArgs
    {
        public RowEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    public class CancelableCellEventArgs : CancelEventArgs
    {
        public CancelableCellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class CancelableRowEventArgs : CancelEventArgs
    {
        public CancelableRowEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    public class BeforeCellUpdateEventArgs : CancelEventArgs
    {
        public BeforeCellUpdateEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class AfterSelectChangeEventArgs : EventArgs
    {
        public AfterSelectChangeEventArgs(Type type) { Type = type; }
        public Type Type { get; }
    }

    public class BeforeSelectChangeEventArgs : CancelEventArgs
    {
        public BeforeSelectChangeEventArgs(Type type) { Type = type; }
        public Type Type { get; }
    }

    /// <summary>Declared for the host's handlers; the stand-in grid adds no rows from its own UI.</summary>
    public class BeforeRowInsertEventArgs : CancelEventArgs
    {
    }

    /// <summary>Declared for the host's handlers; the stand-in grid deletes no rows from its own UI.</summary>
    public class BeforeRowsDeletedEventArgs : CancelEventArgs
    {
    }

    public class DoubleClickCellEventArgs : EventArgs
    {
        public DoubleClickCellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class DoubleClickHeaderEventArgs : EventArgs
    {
        public DoubleClickHeaderEventArgs(ColumnHeader header) { Header = header; }
        public ColumnHeader Header { get; }
    }

    public class DoubleClickRowEventArgs : EventArgs
    {
        public DoubleClickRowEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    /// <summary>Page header and footer, and how many pages wide the grid prints.</summary>
    public class LogicalPageLayoutInfo
    {
        public int FitWidthToPages { get; set; }
        public string PageHeader { get; set; } = "";
        public string PageFooter { get; set; } = "";
        public int PageHeaderHeight { get; set; }
        public int PageFooterHeight { get; set; }
        public Appearance PageHeaderAppearance { get; set; } = new Appearance();
        public Appearance PageFooterAppearance { get; set; } = new Appearance();
    }

    public class PrintPreviewSettings
    {
        public int DialogHeight { get; set; }
        public int DialogWidth { get; set; }
        public int DialogLeft { get; set; }
        public int DialogTop { get; set; }
        public double Zoom { get; set; } = 1.0;
    }

    public class CancelablePrintEventArgs : CancelEventArgs
    {
        public CancelablePrintEventArgs(PrintDocument printDocument, LogicalPageLayoutInfo defaultLogicalPageLayoutInfo, UltraGridLayout printLayout)
        {
            PrintDocument = printDocument;
            DefaultLogicalPageLayoutInfo = defaultLogicalPageLayoutInfo;
            PrintLayout = printLayout;
        }

        public PrintDocument PrintDocument { get; }
        public LogicalPageLayoutInfo DefaultLogicalPageLayoutInfo { get; }
        public UltraGridLayout PrintLayout { get; }
    }

    public class CancelablePrintPreviewEventArgs : CancelablePrintEventArgs
    {
        public CancelablePrintPreviewEventArgs(PrintDocument printDocument, LogicalPageLayoutInfo defaultLogicalPageLayoutInfo,
            PrintPreviewSettings printPreviewSettings, UltraGridLayout printLayout)
            : base(printDocument, defaultLogicalPageLayoutInfo, printLayout)
        {
            PrintPreviewSettings = printPreviewSettings;
        }

        public PrintPreviewSettings PrintPreviewSettings { get; }
    }

    /// <summary>Raised for each printed page; the page's header and footer can be changed here.</summary>
    public class CancelableLogicalPrintPageEventArgs : CancelEventArgs
    {
        public CancelableLogicalPrintPageEventArgs(LogicalPageLayoutInfo logicalPageLayoutInfo)
        {
            LogicalPageLayoutInfo = logicalPageLayoutInfo;
        }

        public LogicalPageLayoutInfo LogicalPageLayoutInfo { get; }
    }

    /// <summary>
    /// Only All is declared here, while Infragistics defines separate flag values for each category
    /// of row properties.
    /// </summary>
    public enum RowPropertyCategories { All = -1 }

    /// <summary>
    /// Only the seven actions used here are declared, while the Infragistics enum has many more
    /// navigation and editing actions.
    /// </summary>
    public enum UltraGridAction { ExitEditMode, EnterEditMode, AboveCell, BelowCell, NextCellByTab, PrevCellByTab, Copy }
}
