/*
 * Builds MESChart objects with line, bar, pie, scatter and boxplot series and writes each to an
 * HTML page through ChartRefresh. Each page is then loaded in headless Chromium by
 * ChartPage.Probe, which returns as JSON the axis categories, series values and texts that echarts
 * produced. Assertions match substrings of that JSON, so number and key formatting must match
 * exactly. Other tests cover clicks through OnChartClick, the replacing and removal of page files
 * by ChartRefresh, Clear and Close, and the serialization of a mark line label. The collection
 * fixture TempFolder runs around all of these.
 */
using System;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using iMESChart.Option;
using Xunit;

namespace iMESChart.Tests
{
    /// <summary>Leaves the temp folder as it found it (the pages and the copy of echarts).</summary>
    public sealed class TempFolder : IDisposable
    {
        /// <summary>
        /// Captured when the fixture is built, before any test writes a page.
        /// </summary>
        private readonly bool existed = Directory.Exists(ChartPage.Folder);
        public void Dispose()
        {
            // A folder that already existed is left in place, together with whatever pages remain
            // in it.
            if (!existed && Directory.Exists(ChartPage.Folder))
                Directory.Delete(ChartPage.Folder, true);
        }
    }

    [CollectionDefinition("chart")]
    public class ChartCollectionDefinition : ICollectionFixture<TempFolder> { }

    [Collection("chart")]
    public class ChartJobsTests
    {
        /// <summary>
        /// Takes item/value pairs in turn: Table("A", 1.5, "B", 2.25) gives two rows. An odd number
        /// of arguments runs past the array.
        /// </summary>
        private static DataTable Table(params object[] itemValuePairs)
        {
            var t = new DataTable();
            t.Columns.Add("Item", typeof(string));
            t.Columns.Add("Value", typeof(double));
            for (int i = 0; i < itemValuePairs.Length; i += 2) t.Rows.Add(itemValuePairs[i], itemValuePairs[i + 1]);
            return t;
        }

        private static string Show(MESChart chart)
        {
            // ChartRefresh must write exactly one new page, or PageOf's Single throws.
            return ChartPage.PageOf(chart.ChartRefresh);
        }

        [Fact]
        public void LineAndBar_FromDataItems()
        {
            using (var chart = new MESChart())
            {
                chart.Title.Text = "Yield of 'Line 1'";
                var line = new LineChart { Name = "Line" };
                foreach (var v in new[] { "1.5", "3", "2" }) line.Data.Add(new LineData { Value = v });
                var bar = new BarChart { Name = "Bar" };
                foreach (var v in new[] { "2", "1", "4" }) bar.Data.Add(new BarData { Value = v });
                chart.Charts.Add(line);
                chart.Charts.Add(bar);
                string page = Show(chart);
                // Probed before Close, because Close removes the page file.
                string probe = ChartPage.Probe(page);
                chart.Close();

                // Data items without names are placed by index, so values 1.5, 3, 2 become
                // [0,1.5], [1,3], [2,2].
                Assert.Contains("{\"type\":\"line\",\"name\":\"Line\",\"values\":[[0,1.5],[1,3],[2,2]]}", probe);
                Assert.Contains("{\"type\":\"bar\",\"name\":\"Bar\",\"values\":[[0,2],[1,1],[2,4]]}", probe);
                // The title is drawn as text with its single quotes intact.
                Assert.Contains("\"Yield of 'Line 1'\"", probe);
            }
        }

        /// <summary>
        /// Two tables share one category axis (A, B, C'x); a category a table lacks is a gap.
        /// Run under a culture with a decimal comma, and with a quote in a category.
        /// </summary>
        [Fact]
        public void LineAndBar_FromDataTables_ShareOneCategoryAxis()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // de-DE writes 1.5 as "1,5", so the page must not format numbers with the current
            // culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                using (var chart = new MESChart())
                {
                    chart.Charts.Add(new LineChart(Table("A", 1.5, "B", 2.25), "Item", "Value") { Name = "Line" });
                    chart.Charts.Add(new BarChart(Table("B", 4.0, "C'x", 0.5), "Item", "Value") { Name = "Bar" });
                    string probe = ChartPage.Probe(Show(chart));
                    chart.Close();

                    // The categories are the union of both tables in order of first appearance: A
                    // and B from the line, then C'x from the bar.
                    Assert.Contains("\"x\":[[\"A\",\"B\",\"C'x\"]]", probe);
                    // The line has no C'x row, so index 2 holds null and the line shows a gap
                    // there.
                    Assert.Contains("\"name\":\"Line\",\"values\":[[0,1.5],[1,2.25],[2,null]]", probe);
                    Assert.Contains("\"name\":\"Bar\",\"values\":[[0,null],[1,4],[2,0.5]]", probe);
                    // The shared category axis exists only in the page; it is not added to
                    // chart.Axis_X.
                    Assert.Equal(0, chart.Axis_X.Count);
                }
            }
            finally { Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void Pie_FromDataTable_DrawsItsLabels()
        {
            using (var chart = new MESChart())
            {
                // Pie values carry no category index, so they come back as [[90],[10]].
                var pie = new PieChart(Table("Pass", 90.0, "Fail", 10.0), "Item", "Value") { Name = "Result" };
                pie.Label.Show = true;
                pie.Label.Formatter = "{b}: {d}%";
                pie.RadiusOuter = 0.6;
                chart.Charts.Add(pie);
                string probe = ChartPage.Probe(Show(chart));
                chart.Close();

                Assert.Contains("{\"type\":\"pie\",\"name\":\"Result\",\"values\":[[90],[10]]}", probe);
                // {b} is the item name and {d} its percent of the total: 90 / (90 + 10) gives 90%.
                Assert.Contains("\"Pass: 90%\"", probe);
                Assert.Contains("\"Fail: 10%\"", probe);
            }
        }

        /// <summary>One series of points given by hand, one read from MESChart.DataSource by table index.</summary>
        [Fact]
        public void Scatter_FromDataItems_AndFromDataSourceTable()
        {
            using (var chart = new MESChart())
            {
                // Value axes on both sides, so each scatter value is an x,y pair.
                chart.Axis_X.Add(new Axis { Type = AxisType.value });
                chart.Axis_Y.Add(new Axis { Type = AxisType.value });
                var byHand = new ScatterChart { Name = "Hand" };
                byHand.Data.Add(new ScatterData(new PointF(1.5f, 2f)));
                byHand.Data.Add(new ScatterData("P2", new PointF(3f, 4.25f)));
                var t = new DataTable();
                t.Columns.Add("X", typeof(double));
                t.Columns.Add("Y", typeof(double));
                t.Rows.Add(5.5, 1.0);
                t.Rows.Add(6.0, 2.5);
                chart.DataSource = new DataSet();
                chart.DataSource.Tables.Add(t);
                chart.Charts.Add(byHand);
                // DataSourceIndex 0 reads the table added to DataSource above, taking its X and Y
                // columns: rows (5.5, 1.0) and (6.0, 2.5) become [5.5,1] and [6,2.5].
                chart.Charts.Add(new ScatterChart { Name = "Table", DataSourceIndex = 0 });
                string probe = ChartPage.Probe(Show(chart));
                chart.Close();

                Assert.Contains("{\"type\":\"scatter\",\"name\":\"Hand\",\"values\":[[1.5,2],[3,4.25]]}", probe);
                Assert.Contains("{\"type\":\"scatter\",\"name\":\"Table\",\"values\":[[5.5,1],[6,2.5]]}", probe);
            }
        }

        [Fact]
        public void Boxplot_FromDataItems()
        {
            using (var chart = new MESChart())
            {
                var box = new BoxplotChart { Name = "Thickness" };
                box.Data.Add(new BoxplotData { Name = "Lot1", Min = 1, Q1 = 2, Q2 = 2.5, Q3 = 3, Max = 4 });
                box.Data.Add(new BoxplotData { Name = "Lot2", Min = 2, Q1 = 3, Q2 = 3.5, Q3 = 4, Max = 6 });
                chart.Charts.Add(box);
                string probe = ChartPage.Probe(Show(chart));
                chart.Close();

                // Each box is prefixed by its index and then gives min, Q1, median, Q3 and max.
                Assert.Contains("{\"type\":\"boxplot\",\"name\":\"Thickness\",\"values\":[[0,1,2,2.5,3,4],[1,2,3,3.5,4,6]]}", probe);
            }
        }

        [Fact]
        public void MarkLinePoint_LabelTakesTextOptions()
        {
            var point = new MarkLinePoint();
            point.Label.Show = true;
            point.Label.Formatter = "{b}";
            // Serialization returns object-literal text with single-quoted strings, not JSON.
            Assert.Contains("formatter:'{b}'", point.Serialization(new System.Collections.Generic.Dictionary<string, object>()));
        }

        /// <summary>
        /// A click on the second point: the page hands the item to window.external (the control
        /// under a WebBrowser; here the probe stands in and keeps what it is given), which
        /// OnChartClick turns into the ChartClick event.
        /// </summary>
        [Fact]
        public void Click_OnAPoint_RaisesChartClick()
        {
            // After 500 ms the script replaces window.external.OnChartClick so the JSON lands in
            // the page title. It turns the point at index 1, value 3, into pixels and dispatches a
            // full pointer and mouse sequence at that spot on the canvas.
            const string click =
                "setTimeout(function () { window.external.OnChartClick = function (json) { document.title = json; };" +
                " var p = chart.convertToPixel({ seriesIndex: 0 }, [1, 3]), r = chart.getDom().getBoundingClientRect();" +
                " var target = chart.getDom().querySelector('canvas');" +
                " ['pointermove', 'pointerdown', 'mousedown', 'pointerup', 'mouseup', 'click'].forEach(function (t) {" +
                "   var o = { clientX: r.left + p[0], clientY: r.top + p[1], bubbles: true, pointerType: 'mouse' };" +
                "   target.dispatchEvent(t.indexOf('pointer') == 0 ? new PointerEvent(t, o) : new MouseEvent(t, o)); }); }, 500);";
            using (var chart = new MESChart())
            {
                // The page's own script, run before the options are applied: headless, the symbols
                // would otherwise stay mid-animation, too small to be hit.
                chart.Js = "option.animation = false;";
                var line = new LineChart { Name = "Line" };
                foreach (var v in new[] { "1", "3" }) line.Data.Add(new LineData { Value = v });
                chart.Charts.Add(line);
                // With a custom script, Probe returns the title, here the JSON the page passed for
                // the click.
                string json = ChartPage.Probe(Show(chart), click);
                chart.Close();
                iMESChartClickEventArgs clicked = null;
                // The handler is attached after Close: OnChartClick works on the JSON alone and
                // still raises the event.
                chart.ChartClick += (s, e) => clicked = e;
                chart.OnChartClick(json);

                Assert.NotNull(clicked);
                Assert.Equal(ChartType.line, clicked.ChartType);
                Assert.Equal("Line", clicked.ChartName);
                Assert.Equal(1, clicked.DataIndex);
                Assert.Equal("3", clicked.DataValue);
                // The point was given no name, so its name comes back as "1", the same as its
                // index.
                Assert.Equal("1", clicked.DataName);
            }
        }

        [Fact]
        public void ChartRefresh_AfterAChange_ShowsTheNewPageAndRemovesTheOld()
        {
            using (var chart = new MESChart())
            {
                var line = new LineChart { Name = "Line" };
                line.Data.Add(new LineData { Value = "1" });
                chart.Charts.Add(line);
                string first = Show(chart);
                line.Data.Add(new LineData { Value = "7" });
                // Each refresh writes a new page file, so PageOf finds a different path.
                string second = Show(chart);
                string probe = ChartPage.Probe(second);
                chart.Close();

                Assert.Contains("\"values\":[[0,1],[1,7]]", probe);
                // The previous page is deleted in the background, so Gone polls for it.
                Assert.True(ChartPage.Gone(first));
            }
        }

        [Fact]
        public void ClearAndClose_RemoveThePage()
        {
            using (var chart = new MESChart())
            {
                // Before any refresh there is no page, and GetHtmlFileBytes returns null.
                Assert.Null(chart.GetHtmlFileBytes());
                var line = new LineChart { Name = "Line" };
                line.Data.Add(new LineData { Value = "1" });
                chart.Charts.Add(line);
                string shown = Show(chart);
                // GetHtmlFileBytes returns exactly the current page file.
                Assert.Equal(File.ReadAllBytes(shown), chart.GetHtmlFileBytes());

                // Clear also writes a new page, with an empty option and no series, and removes
                // the one shown before.
                string cleared = ChartPage.PageOf(chart.Clear);
                Assert.Contains("var option = {};", Encoding.UTF8.GetString(chart.GetHtmlFileBytes()));
                Assert.Contains("\"series\":[]", ChartPage.Probe(cleared));
                Assert.True(ChartPage.Gone(shown));

                chart.Close();
                // Close removes the current page before it returns, with no waiting, unlike pages
                // replaced by a refresh.
                Assert.False(File.Exists(cleared));
            }
        }
    }
}
