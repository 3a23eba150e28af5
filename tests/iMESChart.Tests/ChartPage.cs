using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using iMESChart;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace iMESChart.Tests
{
    /// <summary>
    /// Finds the page a MESChart call writes and opens it in headless Chromium (the WebBrowser
    /// has no engine under Mono here). Set IMESCHART_SHOTS to a folder to keep screenshots.
    /// </summary>
    internal static class ChartPage
    {
        public static readonly string Folder = Path.Combine(Path.GetTempPath(), "iMESChart");

        /// <summary>What echarts made of the options: axis categories, series values, texts drawn.</summary>
        private const string ProbeJs =
            "setTimeout(function () { try { var o = chart.getOption(); document.title = JSON.stringify({" +
            " x: (o.xAxis || []).map(function (a) { return (a.data || []).map(function (d) { return d && d.value !== undefined ? d.value : d; }); })," +
            " series: chart.getModel().getSeries().map(function (s) { var d = s.getData(), v = [];" +
            "   for (var i = 0; i < d.count(); i++) v.push(d.getValues(i)); return { type: s.subType, name: s.name, values: v }; })," +
            " texts: chart.getZr().storage.getDisplayList(true).filter(function (e) { return e.style && e.style.text != null; })" +
            "   .map(function (e) { return String(e.style.text); }) }); } catch (e) { document.title = 'ERROR ' + e; } }, 500);";

        /// <summary>Runs the action and returns the one page it wrote.</summary>
        public static string PageOf(Action action)
        {
            var before = Pages();
            action();
            return Pages().Except(before).Single();
        }

        public static HashSet<string> Pages()
        {
            return new HashSet<string>(Directory.Exists(Folder) ? Directory.GetFiles(Folder, "*.html") : new string[0]);
        }

        /// <summary>Loads a copy of the page with the probe appended and returns the probe's JSON.</summary>
        public static string Probe(string page, string probeJs = ProbeJs)
        {
            string probe = page + ".probe.html";
            File.WriteAllText(probe, File.ReadAllText(page).Replace("</body>", "<script>" + probeJs + "</script></body>"));
            try
            {
                string dom = Chromium.Run("--dump-dom", "file://" + probe);
                string shots = Environment.GetEnvironmentVariable("IMESCHART_SHOTS");
                if (!string.IsNullOrEmpty(shots))
                    Chromium.Run("--screenshot=" + Path.Combine(shots, new StackTrace().GetFrame(1).GetMethod().Name + ".png"), "file://" + page);
                return WebUtility.HtmlDecode(Regex.Match(dom, "<title>(.*?)</title>", RegexOptions.Singleline).Groups[1].Value);
            }
            finally { File.Delete(probe); }
        }

        /// <summary>Waits for the background delete of a page left behind (MESChart waits 500 ms).</summary>
        public static bool Gone(string page)
        {
            for (int i = 0; i < 40 && File.Exists(page); i++) Thread.Sleep(100);
            return !File.Exists(page);
        }
    }
}
