/*
 * Runs the MESws web service under Mono's ASP.NET host as an xUnit collection fixture shared by
 * the "service" tests. Client builds a generated SOAP proxy aimed at the started URL. Request
 * builds request XML and Xml parses the string responses. Sql and Rows seed and read PostgreSQL
 * rows directly, and Key makes run-unique values so each test removes only its own rows.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml;
using Npgsql;
using velvaNex.Base;
using Xunit;

namespace MESws.Tests
{
    /// <summary>
    /// Starts the service as README says (mono AspNetHost.exe MESws &lt;port&gt;) on a free 127.0.0.1 port for the
    /// tests of the collection, and stops it afterwards.
    /// </summary>
    public sealed class Service : IDisposable
    {
        readonly Process host;
        public readonly string Url;

        public Service()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "MESws", "wsInvoke.asmx"))) dir = Path.GetDirectoryName(dir.TrimEnd('/'));
            // Port 0 lets the system choose a free loopback port, released at once for the host to
            // bind.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AspNetHost.exe") + "\" MESws " + port)
            {
                WorkingDirectory = dir, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            host = Process.Start(psi);
            // Waits for the host's first output line before polling.
            host.StandardOutput.ReadLine();   // "Serving ..."
            // Both redirected streams are drained to the end on background threads so the host
            // never blocks on a full pipe, and the threads do not keep the test process alive.
            new Thread(() => host.StandardOutput.ReadToEnd()) { IsBackground = true }.Start();
            new Thread(() => host.StandardError.ReadToEnd()) { IsBackground = true }.Start();
            Url = "http://127.0.0.1:" + port + "/MESws/wsInvoke.asmx";
            for (int i = 0; ; i++)
            {
                // Polls the WSDL every 500 ms. Unlike Site, every WebException retries, including
                // an HTTP error status, and after about 61 tries it escapes.
                try { using (var wc = new WebClient()) wc.DownloadString(Url + "?WSDL"); break; }
                catch (WebException) when (i < 60) { Thread.Sleep(500); }
            }
        }

        public void Dispose()
        {
            // Kill only a running host, since Kill throws once it has exited; then wait up to 10
            // seconds.
            if (!host.HasExited) host.Kill();
            host.WaitForExit(10000);
            host.Dispose();
        }

        /// <summary>015's generated client, pointed at the service as LocalizeWebService does.</summary>
        public obraNix.wsInvoke.wsInvoke Client() => new obraNix.wsInvoke.wsInvoke { Url = Url, EnableDecompression = true };

        /// <summary>The request XML as the clients build it with 023.</summary>
        public static string Request(params string[] nameValues)
        {
            string p = "";
            // nameValues alternate name and value, and each pair becomes a String parameter keyed
            // by the lower-cased name. For example, Request("FactorSerial", "F1") gives
            // factorserial/FactorSerial = F1.
            for (int i = 0; i < nameValues.Length; i += 2)
                p += iMESComXML.CombineXMLParameter(nameValues[i].ToLower(), nameValues[i], "String", nameValues[i + 1], "");
            // The identity is always computer TWS-PC and user TWSUSER, stamped with the current
            // time as text.
            return iMESComXML.CombineXMLRequest(iMESComXML.CombineXMLIdentity("TWS-PC", "TWSUSER", DateTime.Now.ToString()), p);
        }

        public static XmlDocument Xml(object response)
        {
            var doc = new XmlDocument();
            // Service calls return object, and the cast requires a string.
            doc.LoadXml((string)response);
            return doc;
        }

        public const string Conn = "Host=127.0.0.1;Port=5432;Database=mes;Username=mes;Password=mes";

        /// <summary>
        /// Runs one statement with no result on its own connection; values bind positionally to $1,
        /// $2 and so on.
        /// </summary>
        public static void Sql(string sql, params object[] values)
        {
            using (var cn = new NpgsqlConnection(Conn))
            {
                cn.Open();
                using (var cmd = new NpgsqlCommand(sql, cn))
                {
                    foreach (object v in values) cmd.Parameters.Add(new NpgsqlParameter { Value = v });
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Loads a whole query result into a DataTable; values bind positionally as in Sql.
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

        /// <summary>A key of this test run, so that the rows are the tests' own.</summary>
        public static string Key(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 10);
    }

    /// <summary>
    /// Binds the name "service" to one Service started before the collection's first test and
    /// disposed after its last.
    /// </summary>
    [CollectionDefinition("service")]
    public class ServiceCollection : ICollectionFixture<Service> { }
}
