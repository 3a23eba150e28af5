/*
 * Starts the example web site under Mono's ASP.NET host as an xUnit collection fixture, waits
 * until it answers HTTP, and kills it when the collection ends. User drives pages over HTTP. It
 * keeps one cookie container across all its requests. After each response it replaces its
 * hidden-field map with the hidden inputs parsed from that page, so a Post sends those fields back
 * together with the caller's name/value pairs. Rows and Key let tests query PostgreSQL directly
 * and use part numbers of their own.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Npgsql;
using Xunit;

namespace CoreDataObject.Web.Tests
{
    /// <summary>
    /// Starts the example site as README says (in 001_CoreDataObject/example: mono AspNetHost.exe . &lt;port&gt; /example)
    /// on a free 127.0.0.1 port for the tests of the collection, and stops it afterwards.
    /// </summary>
    public sealed class Site : IDisposable
    {
        /// <summary>
        /// Kept so Dispose can stop the host process started in the constructor.
        /// </summary>
        readonly Process host;
        public readonly string Url;

        public Site()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "001_CoreDataObject", "example", "Web.config"))) dir = Path.GetDirectoryName(dir.TrimEnd('/'));
            // Binding to port 0 lets the system choose a free loopback port. The listener is
            // stopped at once so the host can bind that port itself.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AspNetHost.exe") + "\" . " + port + " /example")
            {
                WorkingDirectory = Path.Combine(dir, "001_CoreDataObject", "example"),
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            // MONO_IOMAP=all makes Mono ignore case and backslash differences in file paths.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            host = Process.Start(psi);
            // Standard error is redirected, so it is read asynchronously into an empty handler to
            // keep the host from blocking on a full pipe.
            host.ErrorDataReceived += (s, e) => { };
            host.BeginErrorReadLine();
            // Blocks until the host has written its first output line; standard output is not read
            // after this.
            host.StandardOutput.ReadLine();   // "Serving ..."
            Url = "http://127.0.0.1:" + port + "/example/";
            // Polls every 500 ms. Any HTTP response, even an error status, means the site is up. A
            // WebException without a response retries, and once i passes 60 that exception escapes
            // and the fixture fails.
            for (int i = 0; ; i++)
            {
                try { using (var wc = new WebClient()) wc.DownloadString(Url + "Web.config"); break; }
                catch (WebException ex) when (ex.Response != null) { break; }   // the site answers (Web.config is forbidden)
                catch (WebException) when (i < 60) { Thread.Sleep(500); }
            }
        }

        public void Dispose()
        {
            // Kill only when the host is still running, since Kill throws on an exited process;
            // then wait up to 10 seconds for it to end.
            if (!host.HasExited) host.Kill();
            host.WaitForExit(10000);
            host.Dispose();
        }

        public const string Conn = "Host=127.0.0.1;Port=5432;Database=mes;Username=mes;Password=mes";

        /// <summary>
        /// Runs one query on a new connection and loads the whole result into a DataTable. Values
        /// bind in order as positional parameters, so $1 is values[0] and $2 is values[1].
        /// </summary>
        public static DataTable Rows(string sql, params object[] values)
        {
            using (var cn = new NpgsqlConnection(Conn))
            {
                cn.Open();
                using (var cmd = new NpgsqlCommand(sql, cn))
                {
                    foreach (object v in values) cmd.Parameters.Add(new NpgsqlParameter { Value = v });
                    var dt = new DataTable();
                    using (var r = cmd.ExecuteReader()) dt.Load(r);
                    return dt;
                }
            }
        }

        /// <summary>A part number of this test run, so that the rows are the tests' own.</summary>
        public static string Key() => "T" + Guid.NewGuid().ToString("N").Substring(0, 12);
    }

    /// <summary>A user of the site: keeps the session cookie and posts a page back with its hidden fields.</summary>
    public sealed class User
    {
        /// <summary>
        /// Shared by every request of this user, so a session cookie set by one response goes out
        /// with the later ones.
        /// </summary>
        readonly CookieContainer cookies = new CookieContainer();
        readonly string url;
        /// <summary>
        /// Hidden inputs of the last page received; replaced after every response, so a Post sends
        /// the state of the page fetched just before it.
        /// </summary>
        Dictionary<string, string> hidden = new Dictionary<string, string>();
        /// <summary>
        /// Body of the last response; Text reads from it.
        /// </summary>
        public string Html;

        public User(Site site) { url = site.Url; }

        public string Get(string page) => Send(page, null);

        public string Post(string page, params string[] nameValues)
        {
            // Starts from the last page's hidden fields, and the caller's pairs overwrite any of
            // the same name. For example, Post("Edit.aspx", "Part", "T1") sends every hidden field
            // plus Part=T1. nameValues must alternate name and value.
            var fields = new Dictionary<string, string>(hidden);
            for (int i = 0; i < nameValues.Length; i += 2) fields[nameValues[i]] = nameValues[i + 1];
            var body = new StringBuilder();
            // Joins the pairs with & in form encoding, percent-escaping each name and value, so a
            // space becomes %20.
            foreach (var f in fields)
                body.Append(body.Length == 0 ? "" : "&").Append(Uri.EscapeDataString(f.Key)).Append('=').Append(Uri.EscapeDataString(f.Value));
            return Send(page, body.ToString());
        }

        /// <summary>
        /// Sends a GET when body is null and a form POST otherwise, then reads the whole reply as
        /// UTF-8. GetResponse throws on an error status, so a failing page leaves Html and hidden
        /// as they were.
        /// </summary>
        string Send(string page, string body)
        {
            var req = (HttpWebRequest)WebRequest.Create(url + page);
            req.CookieContainer = cookies;
            if (body != null)
            {
                req.Method = "POST";
                req.ContentType = "application/x-www-form-urlencoded";
                byte[] data = Encoding.UTF8.GetBytes(body);
                using (var s = req.GetRequestStream()) s.Write(data, 0, data.Length);
            }
            using (var resp = (HttpWebResponse)req.GetResponse())
            using (var r = new StreamReader(resp.GetResponseStream(), Encoding.UTF8))
                Html = r.ReadToEnd();
            hidden = new Dictionary<string, string>();
            // Matches only hidden inputs whose attributes are written in the order type, name, id,
            // value. Values are HTML-decoded so they post back as plain text.
            foreach (Match m in Regex.Matches(Html, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
                hidden[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
            return Html;
        }

        /// <summary>The value of the text box named so.</summary>
        public string Text(string name)
        {
            // The value attribute is optional and must directly follow type. An input without one,
            // or no matching input at all, leaves group 1 empty, and Text returns an empty string.
            Match m = Regex.Match(Html, "<input type=\"text\"(?: value=\"([^\"]*)\")?[^>]* name=\"" + Regex.Escape(name) + "\"");
            return WebUtility.HtmlDecode(m.Groups[1].Value);
        }
    }

    /// <summary>
    /// Binds the name "site" to one Site that xUnit creates before the collection's first test and
    /// disposes after its last.
    /// </summary>
    [CollectionDefinition("site")]
    public class SiteCollection : ICollectionFixture<Site> { }
}
