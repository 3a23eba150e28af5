// STAND-IN for the commercial Infragistics UltraGridExcelExporter and the Infragistics.Documents.Excel
// worksheet it hands to its events: writes the grid's visible columns and rows (group-by rows as a
// line of their own) to an .xls (Excel97To2003) or .xlsx/.xlsm (Excel2007*) file through NPOI,
// raising InitializeColumn, InitializeRow, CellExported and EndExport; merged cell regions added
// by a CellExported handler become merged regions of the sheet.
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Infragistics.Documents.Excel;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;

namespace Infragistics.Documents.Excel
{
    /// <summary>
    /// Only two formats are declared here, while the Infragistics enum also has macro-enabled and
    /// template formats; Export writes every format other than Excel97To2003 as a plain .xlsx
    /// workbook.
    /// </summary>
    public enum WorkbookFormat { Excel97To2003, Excel2007 }

    public class Worksheet
    {
        internal Worksheet(ISheet sheet)
        {
            Sheet = sheet;
            MergedCellsRegions = new WorksheetMergedCellsRegionCollection(sheet);
        }

        internal ISheet Sheet { get; }
        public WorksheetMergedCellsRegionCollection MergedCellsRegions { get; }
    }

    public class WorksheetMergedCellsRegionCollection
    {
        private readonly ISheet _sheet;
        internal WorksheetMergedCellsRegionCollection(ISheet sheet) { _sheet = sheet; }

        /// <summary>
        /// Add returns nothing in this stub, while Infragistics returns the new merged region so
        /// its value and formatting can be set.
        /// </summary>
        public void Add(int firstRow, int firstColumn, int lastRow, int lastColumn)
        {
            _sheet.AddMergedRegion(new CellRangeAddress(firstRow, lastRow, firstColumn, lastColumn));
        }
    }
}

namespace Infragistics.Win.UltraWinGrid.ExcelExport
{
    public class UltraGridExcelExporter : Component
    {
        public UltraGridExcelExporter() { }
        public UltraGridExcelExporter(IContainer container) { container?.Add(this); }

        /// <summary>The stand-in grid has no value lists; kept for the designer's setting.</summary>
        public bool ExportValueLists { get; set; }

        public event EventHandler<InitializeColumnEventArgs> InitializeColumn;
        public event EventHandler<ExcelExportInitializeRowEventArgs> InitializeRow;
        public event EventHandler<CellExportedEventArgs> CellExported;
        public event EventHandler<EndExportEventArgs> EndExport;

        /// <summary>Writes an Excel 97-2003 workbook.</summary>
        public void Export(UltraGrid grid, string fileName) { Export(grid, fileName, WorkbookFormat.Excel97To2003); }

        public void Export(UltraGrid grid, string fileName, WorkbookFormat format)
        {
            // Any format other than Excel97To2003 gives an XSSF workbook of type XLSX here, so a
            // file named .xlsm still gets the plain workbook content type.
            IWorkbook wb = format == WorkbookFormat.Excel97To2003 ? new HSSFWorkbook()
                : new XSSFWorkbook(XSSFWorkbookType.XLSX);
            UltraGridBand band = grid.DisplayLayout.Bands.Count > 0 ? grid.DisplayLayout.Bands[0] : null;
            ISheet sheet = wb.CreateSheet(string.IsNullOrEmpty(band?.Key) ? "Sheet1" : band.Key);
            var worksheet = new Worksheet(sheet);
            List<UltraGridColumn> cols = grid.ExportColumns();

            IFont bold = wb.CreateFont();
            bold.IsBold = true;
            ICellStyle headerStyle = wb.CreateCellStyle();
            headerStyle.SetFont(bold);
            IRow header = sheet.CreateRow(0);
            var styles = new ICellStyle[cols.Count];
            for (int i = 0; i < cols.Count; i++)
            {
                UltraGridColumn c = cols[i];
                var ce = new InitializeColumnEventArgs(c, c.Format, c.DataType == typeof(DateTime) ? "yyyy/mm/dd hh:mm:ss" : null);
                InitializeColumn?.Invoke(this, ce);
                if (!string.IsNullOrEmpty(ce.ExcelFormatStr))
                {
                    styles[i] = wb.CreateCellStyle();
                    styles[i].DataFormat = wb.CreateDataFormat().GetFormat(ce.ExcelFormatStr);
                }
                ICell cell = header.CreateCell(i);
                cell.SetCellValue(c.Header.Caption);
                cell.CellStyle = headerStyle;
                sheet.SetColumnWidth(i, Math.Min(255, Math.Max(1, c.Width / 7)) * 256);
            }

            int rowIndex = 1;
            WriteRows(grid.Rows, sheet, worksheet, cols, styles, ref rowIndex);
            EndExport?.Invoke(this, new EndExportEventArgs(rowIndex - 1, cols.Count - 1, worksheet));

            using (var fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
                wb.Write(fs);
        }

        private void WriteRows(RowsCollection rows, ISheet sheet, Worksheet worksheet, List<UltraGridColumn> cols, ICellStyle[] styles, ref int rowIndex)
        {
            foreach (UltraGridRow row in rows)
            {
                if (row.FilteredOut) continue;
                InitializeRow?.Invoke(this, new ExcelExportInitializeRowEventArgs(row, rowIndex));
                IRow xrow = sheet.CreateRow(rowIndex);
                if (row is UltraGridGroupByRow g)
                    xrow.CreateCell(0).SetCellValue(g.Description);
                else
                    for (int i = 0; i < cols.Count; i++)
                    {
                        SetValue(xrow.CreateCell(i), row.Cells[cols[i]].Value, styles[i]);
                        CellExported?.Invoke(this, new CellExportedEventArgs(row, cols[i], rowIndex, i, worksheet));
                    }
                rowIndex++;
                if (row is UltraGridGroupByRow group)
                    WriteRows(group.Rows, sheet, worksheet, cols, styles, ref rowIndex);
            }
        }

        private static void SetValue(ICell cell, object value, ICellStyle style)
        {
            switch (value)
            {
                case null:
                case DBNull _:
                    return;
                case DateTime d: cell.SetCellValue(d); break;
                case bool b: cell.SetCellValue(b); break;
                case string s: cell.SetCellValue(s); break;
                case byte[] _: return;
                default:
                    if (value is IConvertible && !(value is char)) cell.SetCellValue(Convert.ToDouble(value));
                    else cell.SetCellValue(value.ToString());
                    break;
            }
            if (style != null) cell.CellStyle = style;
        }
    }

    public class InitializeColumnEventArgs : EventArgs
    {
        public InitializeColumnEventArgs(UltraGridColumn column, string frameworkFormatStr, string excelFormatStr)
        {
            Column = column;
            FrameworkFormatStr = frameworkFormatStr;
            ExcelFormatStr = excelFormatStr;
        }

        public UltraGridColumn Column { get; }
        public string FrameworkFormatStr { get; }
        public string ExcelFormatStr { get; set; }
    }

    public class ExcelExportInitializeRowEventArgs : EventArgs
    {
        public ExcelExportInitializeRowEventArgs(UltraGridRow row, int currentRowIndex) { Row = row; CurrentRowIndex = currentRowIndex; }
        public UltraGridRow Row { get; }
        public int CurrentRowIndex { get; }
    }

    public class CellExportedEventArgs : EventArgs
    {
        public CellExportedEventArgs(UltraGridRow gridRow, UltraGridColumn gridColumn, int currentRowIndex, int currentColumnIndex, Worksheet currentWorksheet)
        {
            GridRow = gridRow;
            GridColumn = gridColumn;
            CurrentRowIndex = currentRowIndex;
            CurrentColumnIndex = currentColumnIndex;
            CurrentWorksheet = currentWorksheet;
        }

        public UltraGridRow GridRow { get; }
        public UltraGridColumn GridColumn { get; }
        public int CurrentRowIndex { get; }
        public int CurrentColumnIndex { get; }
        public Worksheet CurrentWorksheet { get; }
    }

    public class EndExportEventArgs : EventArgs
    {
        public EndExportEventArgs(int currentRowIndex, int currentColumnIndex, Worksheet currentWorksheet)
        {
            CurrentRowIndex = currentRowIndex;
            CurrentColumnIndex = currentColumnIndex;
            CurrentWorksheet = currentWorksheet;
        }

        /// <summary>The worksheet row of the last exported grid row (the header is row 0).</summary>
        public int CurrentRowIndex { get; }
        public int CurrentColumnIndex { get; }
        public Worksheet CurrentWorksheet { get; }
    }
}
