// STAND-IN for the print preview of the commercial Infragistics UltraGrid: PrintPreview raises
// InitializePrintPreview (dialog size, zoom, page header/footer, fit-to-width, landscape), then shows
// a WinForms PrintPreviewDialog whose pages draw the grid's visible columns and rows (group-by rows
// with their rows), raising InitializeLogicalPrintPage for each page.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public partial class UltraGrid
    {
        public void PrintPreview(RowPropertyCategories rowPropertyCategories)
        {
            EnsureRows();
            var doc = new PrintDocument { DocumentName = string.IsNullOrEmpty(Text) ? Name : Text };
            var info = new LogicalPageLayoutInfo();
            Rectangle area = Screen.FromControl(this).WorkingArea;
            var settings = new PrintPreviewSettings { DialogWidth = 800, DialogHeight = 600, DialogLeft = area.Left, DialogTop = area.Top };
            var e = new CancelablePrintPreviewEventArgs(doc, info, settings, DisplayLayout);
            InitializePrintPreview?.Invoke(this, e);
            if (e.Cancel) return;

            var lines = new List<UltraGridRow>();
            AddPrintRows(Rows, lines);
            List<UltraGridColumn> cols = ExportColumns();
            int next = 0, page = 0;
            doc.BeginPrint += (s, a) => { next = 0; page = 0; };
            doc.PrintPage += (s, a) =>
            {
                page++;
                var pageInfo = new LogicalPageLayoutInfo
                {
                    FitWidthToPages = info.FitWidthToPages, PageHeader = info.PageHeader, PageFooter = info.PageFooter,
                    PageHeaderHeight = info.PageHeaderHeight, PageFooterHeight = info.PageFooterHeight,
                    PageHeaderAppearance = info.PageHeaderAppearance, PageFooterAppearance = info.PageFooterAppearance
                };
                InitializeLogicalPrintPage?.Invoke(this, new CancelableLogicalPrintPageEventArgs(pageInfo, page));
                next = PrintPage(a, pageInfo, cols, lines, next);
                a.HasMorePages = next < lines.Count;
            };

            using (var dlg = new PrintPreviewDialog())
            {
                dlg.Document = doc;
                dlg.StartPosition = FormStartPosition.Manual;
                dlg.Bounds = new Rectangle(settings.DialogLeft, settings.DialogTop, settings.DialogWidth, settings.DialogHeight);
                dlg.PrintPreviewControl.Zoom = settings.Zoom;
                dlg.ShowDialog(FindForm());
            }
        }

        private static void AddPrintRows(RowsCollection rows, List<UltraGridRow> lines)
        {
            foreach (UltraGridRow r in rows.List.Where(x => !x.FilteredOut))
            {
                lines.Add(r);
                if (r is UltraGridGroupByRow g) AddPrintRows(g.Rows, lines);
            }
        }

        /// <summary>Draws one page from row index <paramref name="first"/>; returns the next row to print.</summary>
        private int PrintPage(PrintPageEventArgs a, LogicalPageLayoutInfo info, List<UltraGridColumn> cols, List<UltraGridRow> lines, int first)
        {
            Graphics g = a.Graphics;
            Rectangle m = a.MarginBounds;
            DrawBand(g, info.PageHeader, new Rectangle(m.Left, m.Top, m.Width, info.PageHeaderHeight), info.PageHeaderAppearance);
            DrawBand(g, info.PageFooter, new Rectangle(m.Left, m.Bottom - info.PageFooterHeight, m.Width, info.PageFooterHeight), info.PageFooterAppearance);

            int total = Math.Max(1, cols.Sum(c => c.Width));
            float scale = info.FitWidthToPages > 0 || total > m.Width ? Math.Min(1f, (float)m.Width / total) : 1f;
            int rowHeight = Font.Height + 6;
            int y = m.Top + info.PageHeaderHeight;
            int bottom = m.Bottom - info.PageFooterHeight;
            using (var font = new Font(Font.FontFamily, Font.Size * Math.Max(scale, 0.5f)))
            {
                int x = m.Left;
                foreach (UltraGridColumn c in cols)
                {
                    var r = new Rectangle(x, y, (int)(c.Width * scale), rowHeight);
                    g.FillRectangle(Brushes.Gainsboro, r);
                    g.DrawRectangle(Pens.Gray, r);
                    g.DrawString(c.Header.Caption, font, Brushes.Black, r);
                    x = r.Right;
                }
                y += rowHeight;
                int i = first;
                for (; i < lines.Count && y + rowHeight <= bottom; i++, y += rowHeight)
                {
                    UltraGridRow row = lines[i];
                    if (row is UltraGridGroupByRow gr)
                    {
                        var r = new Rectangle(m.Left, y, x - m.Left, rowHeight);
                        g.FillRectangle(Brushes.Lavender, r);
                        g.DrawRectangle(Pens.Gray, r);
                        g.DrawString(gr.Description, font, Brushes.Black, new Rectangle(r.Left + gr.Depth * 12, r.Top, r.Width, r.Height));
                        continue;
                    }
                    int cx = m.Left;
                    foreach (UltraGridColumn c in cols)
                    {
                        var r = new Rectangle(cx, y, (int)(c.Width * scale), rowHeight);
                        g.DrawRectangle(Pens.LightGray, r);
                        g.DrawString(row.Cells[c].Text, font, Brushes.Black, r);
                        cx = r.Right;
                    }
                }
                return i == first && first < lines.Count ? first + 1 : i;
            }
        }

        private void DrawBand(Graphics g, string text, Rectangle r, Appearance app)
        {
            if (string.IsNullOrEmpty(text) || r.Height <= 0) return;
            var format = new StringFormat { LineAlignment = StringAlignment.Center };
            format.Alignment = app.TextHAlign == HAlign.Center ? StringAlignment.Center
                : app.TextHAlign == HAlign.Right ? StringAlignment.Far : StringAlignment.Near;
            g.DrawString(text, Font, Brushes.Black, r, format);
        }
    }
}
