/*
 * Opens the chart's design-time editors through a real PropertyGrid on a message loop.
 * EditInPropertyGrid shows a form, and a timer expands the given path of grid rows and clicks the
 * row's single visible button, which opens the editor modally. A second timer ticks inside that
 * modal loop, lets the test act on the dialog and presses its OK button. A third timer closes
 * everything after 20 s. Exceptions caught in timer handlers are rethrown once Application.Run
 * returns, and the tests then check the chart's collections and the page text from Page.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using iMESChart.Option;
using Xunit;

namespace iMESChart.Tests
{
    /// <summary>
    /// The design-time editors as a designer opens them: the "..." button of a PropertyGrid row
    /// (under Xvfb) opens the editor dialog, timers work in it and press its OK button.
    /// </summary>
    [Collection("chart")]
    public class DesignerTests
    {
        /// <summary>
        /// Depth-first, starting with c itself, so nested buttons, lists and grids are found.
        /// </summary>
        private static IEnumerable<Control> All(Control c)
        {
            yield return c;
            foreach (Control child in c.Controls)
                foreach (Control x in All(child)) yield return x;
        }

        private static void EditInPropertyGrid(object selected, string[] path, Action<Form> inDialog)
        {
            using (var form = new Form { Width = 500, Height = 700 })
            using (var grid = new PropertyGrid { Dock = DockStyle.Fill, SelectedObject = selected })
            {
                form.Controls.Add(grid);
                Exception failure = null;
                // open fires 300 ms after the form is shown. inside fires 500 ms after it is
                // started, which happens within the dialog's modal loop. bail fires at 20 s.
                var open = new Timer { Interval = 300 };
                var inside = new Timer { Interval = 500 };
                var bail = new Timer { Interval = 20000 };
                // Collects the list before closing, since closing forms changes
                // Application.OpenForms.
                Action closeDialogs = () => { foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != form).ToList()) f.Close(); };
                // Keeps an earlier failure over the timeout.
                bail.Tick += (s, e) => { bail.Stop(); failure = failure ?? new TimeoutException("editor dialog"); closeDialogs(); form.Close(); };
                inside.Tick += (s, e) =>
                {
                    inside.Stop();
                    try
                    {
                        // Exactly one form besides the grid's must be open, the editor dialog.
                        Form dialog = Application.OpenForms.Cast<Form>().Single(f => f != form);
                        inDialog(dialog);
                        // The confirming button is accepted under either label.
                        All(dialog).OfType<Button>().Single(b => b.Text == "OK" || b.Text == "Confirm").PerformClick();
                    }
                    catch (Exception ex) { failure = ex; closeDialogs(); }
                };
                open.Tick += (s, e) =>
                {
                    open.Stop();
                    try
                    {
                        GridItem item = grid.SelectedGridItem;
                        while (item.Parent != null) item = item.Parent;
                        foreach (string label in path)
                        {
                            // An unknown label makes Find return null, and setting Expanded then
                            // throws, which ends up in failure.
                            item = Find(item, label);
                            item.Expanded = true;
                        }
                        grid.SelectedGridItem = item;
                        // Started before the click because PerformClick does not return until the
                        // modal dialog closes.
                        inside.Start();
                        // The row's "..." button: opens the editor modally.
                        All(grid).OfType<Button>().Single(b => b.Visible).PerformClick();
                    }
                    catch (Exception ex) { failure = failure ?? ex; }
                    // Closing the form ends Application.Run, whether the dialog finished or an
                    // exception was caught.
                    form.Close();
                };
                form.Shown += (s, e) => { open.Start(); bail.Start(); };
                Application.Run(form);
                // Stopped so it cannot fire after the run ended.
                bail.Stop();
                if (failure != null) throw failure;
            }
        }

        /// <summary>
        /// Descends only into category rows, so a property nested under another property is reached
        /// only through path.
        /// </summary>
        private static GridItem Find(GridItem parent, string label)
        {
            foreach (GridItem g in parent.GridItems)
            {
                if (g.Label == label) return g;
                GridItem inner = g.GridItemType == GridItemType.Category ? Find(g, label) : null;
                if (inner != null) return inner;
            }
            return null;
        }

        private static PropertyGrid GridOf(Form dialog)
        {
            return All(dialog).OfType<PropertyGrid>().Single();
        }

        private static string Page(MESChart chart)
        {
            // Refresh writes the page, and Close then removes it, so the text is read in between.
            chart.ChartRefresh();
            string page = Encoding.UTF8.GetString(chart.GetHtmlFileBytes());
            chart.Close();
            return page;
        }

        [Fact]
        public void ChartsEditor_AddsTheChosenSeries()
        {
            using (var chart = new MESChart())
            {
                EditInPropertyGrid(chart, new[] { "Charts" }, dialog =>
                {
                    // The combo box picks which series type the Add button creates.
                    All(dialog).OfType<ComboBox>().Single().SelectedItem = typeof(LineChart);
                    All(dialog).OfType<Button>().Single(b => b.Text == "Add").PerformClick();
                    ((LineChart)GridOf(dialog).SelectedObject).Name = "Added";
                });

                Assert.Equal("Added", Assert.IsType<LineChart>(Assert.Single(chart.Charts.ToList())).Name);
                // The page writes the options as a script literal with single quotes.
                Assert.Contains("series:[{type:'line',name:'Added'", Page(chart));
            }
        }

        [Fact]
        public void AxisEditor_AddsAnAxis_ListedByItsType()
        {
            using (var chart = new MESChart())
            {
                string listed = null;
                EditInPropertyGrid(chart, new[] { "Axis_X" }, dialog =>
                {
                    All(dialog).OfType<Button>().Single(b => b.Text == "Add").PerformClick();
                    ((Axis)GridOf(dialog).SelectedObject).Name = "Lot";
                    ListBox members = All(dialog).OfType<ListBox>().Single();
                    // The list shows the item's type name, "Axis", even after its Name is set.
                    listed = members.GetItemText(members.Items[0]);
                });

                Assert.Equal("Lot", Assert.Single(chart.Axis_X.ToList()).Name);
                Assert.Equal("Axis", listed);
                Assert.Contains("xAxis:[{name:'Lot'", Page(chart));
            }
        }
    }
}
