using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace iMESChart
{
    /// <summary>
    /// The control part of MESChart: a WebBrowser showing the page that CreateHtml writes to the
    /// temp folder, beside a copy of the chart library (echarts.min.js, copied beside the DLL by
    /// the build).
    /// </summary>
    [ComVisible(true)]
    public partial class MESChart : UserControl
    {
        private const string ChartLibrary = "echarts.min.js";

        private IContainer components = null;
        private WebBrowser webBrowser;

        [Category("iMESChart")]
        [Description("圖表點擊事件")]
        public event iMESChartClickHandler ChartClick;

        [Category("iMESChart")]
        [Description("數據源, ScatterChart/EffectScatterChart 的 DataSourceIndex 為其中 Table 的 Index")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DataSet DataSource { get; set; } = null;

        /// <summary>
        /// Writes the page for these options, shows it, and removes the page shown before.
        /// </summary>
        private void CreateHtml(string options, string guid)
        {
            string folder = Path.Combine(Path.GetTempPath(), "iMESChart");
            string library = Path.Combine(folder, ChartLibrary);
            if (!File.Exists(library))
            {
                Directory.CreateDirectory(folder);
                // CodeBase: the DLL's own folder, also when the runtime runs a shadow copy of it.
                File.Copy(Path.Combine(Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath), ChartLibrary), library, true);
            }

            string html;
            using (StreamReader reader = new StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("iMESChart.MESChart.html")))
                html = reader.ReadToEnd();
            html = html.Replace("/*DATASOURCE*/", DataSourceJs()).Replace("/*JS*/", Js ?? "").Replace("/*OPTIONS*/", options);

            string page = Path.Combine(folder, guid + ".html");
            CreateFile(html, page);
            HtmlFileBytes = File.ReadAllBytes(page);

            // The page shown before is deleted once the browser has had time to leave it.
            foreach (string file in Files)
                new Thread(DeleteFile) { IsBackground = true }.Start(file);
            Files.Clear();
            Files.Add(page);
            webBrowser.Navigate(page);
        }

        /// <summary>
        /// The tables of DataSource as script arrays, one array of values per row.
        /// </summary>
        private string DataSourceJs()
        {
            if (DataSource == null) return "[]";
            return "[" + string.Join(",", DataSource.Tables.Cast<DataTable>().Select(t =>
                "[" + string.Join(",", t.Rows.Cast<DataRow>().Select(r =>
                    "[" + string.Join(",", r.ItemArray.Select(v => v is DBNull ? "null" : IsNumber(v) ? Convert.ToString(v, CultureInfo.InvariantCulture) : "'" + Common.Escape(v.ToString()) + "'")) + "]")) + "]")) + "]";
        }

        private static bool IsNumber(object v)
        {
            TypeCode code = Type.GetTypeCode(v.GetType());
            return code >= TypeCode.SByte && code <= TypeCode.Decimal;
        }

        /// <summary>
        /// Runs the serialization with the script's number notation (a decimal point) whatever
        /// the user's culture; dates and other text keep the user's format.
        /// </summary>
        private static string InvariantNumbers(Func<string> serialize)
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            CultureInfo numbers = (CultureInfo)culture.Clone();
            numbers.NumberFormat = CultureInfo.InvariantCulture.NumberFormat;
            Thread.CurrentThread.CurrentCulture = numbers;
            try { return serialize(); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }
        }

        /// <summary>
        /// Called by the page (window.external) when a chart item is clicked.
        /// </summary>
        public void OnChartClick(string json)
        {
            ChartClick?.Invoke(this, new iMESChartClickEventArgs(new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(json)));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.webBrowser = new WebBrowser();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.Dock = DockStyle.Fill;
            this.webBrowser.IsWebBrowserContextMenuEnabled = false;
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.ObjectForScripting = this;
            this.webBrowser.ScriptErrorsSuppressed = true;
            this.webBrowser.TabIndex = 0;
            // 
            // MESChart
            // 
            this.Controls.Add(this.webBrowser);
            this.Name = "MESChart";
            this.Size = new System.Drawing.Size(400, 300);
            this.ResumeLayout(false);
        }
    }
}
