// STAND-IN for the print preview of the commercial Infragistics UltraGrid: PrintPreview raises
// InitializePrintPreview (dialog size, zoom, page header/footer, fit-to-width, landscape), draws the
// pages (the grid's visible columns and rows, group-by rows with their rows; InitializeLogicalPrintPage
// for each page) and shows them in a preview window whose Print button prints the document.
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
        /// <summary>
        /// The argument is ignored in this stub, whereas in Infragistics it chooses which row
        /// properties are copied into the print layout. This stub draws each page as a 100 dpi
        /// bitmap and shows the pages in a plain form instead of the library's print preview
        /// dialog.
        /// </summary>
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
            int next = 0;
            doc.BeginPrint += (s, a) => { next = 0; };
            doc.PrintPage += (s, a) =>
            {
                next = PrintPage(a.Graphics, a.MarginBounds, PageInfo(info), cols, lines, next);
                a.HasMorePages = next < lines.Count;
            };

            // Mono's own preview prints through the installed printer's settings and refuses without
            // one, so the pages are drawn here at 100 dpi on the document's paper (Letter by default).
            Size paper = new Size(850, 1100);
            Margins margins = new Margins(100, 100, 100, 100);
            try
            {
                paper = new Size(doc.DefaultPageSettings.PaperSize.Width, doc.DefaultPageSettings.PaperSize.Height);
                margins = doc.DefaultPageSettings.Margins;
            }
            catch (InvalidPrinterException) { }
            bool landscape = false;
            // Without a printer Mono's getter throws, though the setter kept the orientation the control set.
            try { landscape = doc.DefaultPageSettings.Landscape; }
            catch (InvalidPrinterException)
            {
                landscape = typeof(PageSettings).GetField("landscape", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)?.GetValue(doc.DefaultPageSettings) as bool? ?? false;
            }
            if (landscape) paper = new Size(paper.Height, paper.Width);
            var pages = new List<Bitmap>();
            int first = 0;
            do
            {
                var bmp = new Bitmap(paper.Width, paper.Height);
                bmp.SetResolution(100, 100);
                using (Graphics g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    var marginBounds = new Rectangle(margins.Left, margins.Top, paper.Width - margins.Left - margins.Right, paper.Height - margins.Top - margins.Bottom);
                    first = PrintPage(g, marginBounds, PageInfo(info), cols, lines, first);
                }
                pages.Add(bmp);
            } while (first < lines.Count);

            using (var dlg = new PreviewForm(doc, pages, settings))
                dlg.ShowDialog(FindForm());
            foreach (Bitmap b in pages) b.Dispose();
        }

        /// <summary>A copy of the layout info for one page, after InitializeLogicalPrintPage.</summary>
        private LogicalPageLayoutInfo PageInfo(LogicalPageLayoutInfo info)
        {
            var pageInfo = new LogicalPageLayoutInfo
            {
                FitWidthToPages = info.FitWidthToPages, PageHeader = info.PageHeader, PageFooter = info.PageFooter,
                PageHeaderHeight = info.PageHeaderHeight, PageFooterHeight = info.PageFooterHeight,
                PageHeaderAppearance = info.PageHeaderAppearance, PageFooterAppearance = info.PageFooterAppearance
            };
            InitializeLogicalPrintPage?.Invoke(this, new CancelableLogicalPrintPageEventArgs(pageInfo));
            return pageInfo;
        }

        /// <summary>The preview window: one page at a time at the preview zoom, page buttons, Print and Close.</summary>
        private class PreviewForm : Form
        {
            private readonly List<Bitmap> _pages;
            private readonly PictureBox _picture = new PictureBox { SizeMode = PictureBoxSizeMode.Zoom };
            private readonly ToolStripLabel _pageLabel = new ToolStripLabel();
            private readonly double _zoom;
            private int _page;

            public PreviewForm(PrintDocument doc, List<Bitmap> pages, PrintPreviewSettings settings)
            {
                _pages = pages;
                _zoom = settings.Zoom > 0 ? settings.Zoom : 1.0;
                Text = "Print Preview";
                StartPosition = FormStartPosition.Manual;
                Bounds = new Rectangle(settings.DialogLeft, settings.DialogTop, settings.DialogWidth, settings.DialogHeight);
                var panel = new Panel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = Color.Gray };
                panel.Controls.Add(_picture);
                var bar = new ToolStrip();
                bar.Items.Add("Print", null, (s, e) =>
                {
                    try { doc.Print(); }
                    catch (InvalidPrinterException ex) { MessageBox.Show(this, ex.Message, Text); }
                });
                bar.Items.Add("<", null, (s, e) => ShowPage(_page - 1));
                bar.Items.Add(_pageLabel);
                bar.Items.Add(">", null, (s, e) => ShowPage(_page + 1));
                bar.Items.Add("Close", null, (s, e) => Close());
                Controls.Add(panel);
                Controls.Add(bar);
                ShowPage(0);
            }

            private void ShowPage(int page)
            {
                if (page < 0 || page >= _pages.Count) return;
                _page = page;
                Bitmap b = _pages[page];
                _picture.Image = b;
                _picture.Bounds = new Rectangle(10, 10, (int)(b.Width * _zoom), (int)(b.Height * _zoom));
                _pageLabel.Text = "Page " + (page + 1) + " / " + _pages.Count;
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
        private int PrintPage(Graphics g, Rectangle marginBounds, LogicalPageLayoutInfo info, List<UltraGridColumn> cols, List<UltraGridRow> lines, int first)
        {
            DrawBand(g, info.PageHeader, new Rectangle(marginBounds.Left, marginBounds.Top, marginBounds.Width, info.PageHeaderHeight), info.PageHeaderAppearance);
            DrawBand(g, info.PageFooter, new Rectangle(marginBounds.Left, marginBounds.Bottom - info.PageFooterHeight, marginBounds.Width, info.PageFooterHeight), info.PageFooterAppearance);

            int total = Math.Max(1, cols.Sum(c => c.Width));
            // Any positive FitWidthToPages only shrinks the columns to a single page width and
            // never enlarges them; a grid wider than the margins is shrunk the same way. For
            // example, 1300 pixels of columns in a 650-wide margin give a scale of Math.Min(1, 650
            // / 1300) = 0.5. Infragistics instead reads the value as the number of pages the width
            // may span.
            float scale = info.FitWidthToPages > 0 || total > marginBounds.Width ? Math.Min(1f, (float)marginBounds.Width / total) : 1f;
            int rowHeight = Font.Height + 6;
            int y = marginBounds.Top + info.PageHeaderHeight;
            int bottom = marginBounds.Bottom - info.PageFooterHeight;
            using (var font = new Font(Font.FontFamily, Font.Size * Math.Max(scale, 0.5f)))
            using (var cellFormat = new StringFormat(StringFormatFlags.NoWrap) { Trimming = StringTrimming.EllipsisCharacter, LineAlignment = StringAlignment.Center })
            {
                int x = marginBounds.Left;
                foreach (UltraGridColumn c in cols)
                {
                    var r = new Rectangle(x, y, (int)(c.Width * scale), rowHeight);
                    g.FillRectangle(Brushes.Gainsboro, r);
                    g.DrawRectangle(Pens.Gray, r);
                    g.DrawString(c.Header.Caption, font, Brushes.Black, r, cellFormat);
                    x = r.Right;
                }
                y += rowHeight;
                int i = first;
                for (; i < lines.Count && y + rowHeight <= bottom; i++, y += rowHeight)
                {
                    UltraGridRow row = lines[i];
                    if (row is UltraGridGroupByRow gr)
                    {
                        var r = new Rectangle(marginBounds.Left, y, x - marginBounds.Left, rowHeight);
                        g.FillRectangle(Brushes.Lavender, r);
                        g.DrawRectangle(Pens.Gray, r);
                        g.DrawString(gr.Description, font, Brushes.Black, new Rectangle(r.Left + gr.Depth * 12, r.Top, r.Width, r.Height), cellFormat);
                        continue;
                    }
                    int cx = marginBounds.Left;
                    foreach (UltraGridColumn c in cols)
                    {
                        var r = new Rectangle(cx, y, (int)(c.Width * scale), rowHeight);
                        g.DrawRectangle(Pens.LightGray, r);
                        g.DrawString(row.Cells[c].Text, font, Brushes.Black, r, cellFormat);
                        cx = r.Right;
                    }
                }
                return i == first && first < lines.Count ? first + 1 : i;
            }
        }

        /// <summary>
        /// Of the appearance, this stub reads only TextHAlign and draws the text in black in the
        /// grid's font. Infragistics also applies the appearance's colours and font to page headers
        /// and footers.
        /// </summary>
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
