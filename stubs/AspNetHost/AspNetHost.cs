// Stand-in for the ASP.NET web server (IIS, or Mono's xsp4, which does not start under Mono 6.8
// here: it needs TLS types that Mono.Security no longer has). It serves one site folder on
// 127.0.0.1: System.Web's ApplicationHost makes the ASP.NET application domain, an HttpListener
// takes the requests, and a SimpleWorkerRequest subclass hands each one (verb, path, query, body,
// Content-Type, SOAPAction, cookies) to HttpRuntime and gives back status, headers (content type,
// Set-Cookie, Location...) and body.
//
// Usage: mono AspNetHost.exe <site folder> <port> [virtual dir, default /<site folder name>]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace AspNetHost
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: AspNetHost.exe <site folder> <port> [virtual dir]");
                return 2;
            }
            string site = Path.GetFullPath(args[0]).TrimEnd('/', '\\');
            int port = int.Parse(args[1]);
            string vdir = args.Length > 2 ? args[2] : "/" + Path.GetFileName(site);
            if (!vdir.StartsWith("/")) vdir = "/" + vdir;

            // The application domain loads this type from the site's bin folder. Another host starting at the same
            // time may be putting it there too: the copy is written aside and renamed into place.
            string bin = Path.Combine(site, "bin");
            Directory.CreateDirectory(bin);
            string self = typeof(Program).Assembly.Location;
            string copy = Path.Combine(bin, Path.GetFileName(self));
            byte[] image = File.ReadAllBytes(self);
            if (!File.Exists(copy) || !Same(File.ReadAllBytes(copy), image))
            {
                string temp = copy + "." + Guid.NewGuid().ToString("N");
                File.WriteAllBytes(temp, image);
                if (File.Exists(copy)) File.Replace(temp, copy, null);
                else
                    try { File.Move(temp, copy); }
                    catch (IOException) { File.Delete(temp); }
            }

            var host = new Site(site, vdir);

            var listener = new HttpListener();
            string prefix = "http://127.0.0.1:" + port + "/";
            listener.Prefixes.Add(prefix);
            listener.Start();
            Console.WriteLine("Serving " + site + " at " + prefix.TrimEnd('/') + vdir + "/");
            Console.Out.Flush();

            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = listener.GetContext(); }
                catch (HttpListenerException) { break; }
                ThreadPool.QueueUserWorkItem(_ => Serve(host, ctx, vdir));
            }
            return 0;
        }

        static bool Same(byte[] a, byte[] b)
        {
            if (a.Length != b.Length) return false;
            for (int i = 0; i < a.Length; i++) if (a[i] != b[i]) return false;
            return true;
        }

        /// <summary>
        /// The site's application domain. ASP.NET unloads it when the site's bin folder or Web.config changes (a
        /// build, say); the next request then starts a new one, as the web server does.
        /// </summary>
        sealed class Site
        {
            readonly string site, vdir;
            SiteHost host;
            public Site(string site, string vdir) { this.site = site; this.vdir = vdir; Get(); }

            public SiteHost Get()
            {
                lock (this)
                    return host ?? (host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), vdir, site));
            }

            public void Unloaded(SiteHost old)
            {
                lock (this) if (host == old) host = null;
            }
        }

        static void Serve(Site site, HttpListenerContext ctx, string vdir)
        {
            try
            {
                var req = ctx.Request;
                byte[] body;
                using (var ms = new MemoryStream())
                {
                    req.InputStream.CopyTo(ms);
                    body = ms.ToArray();
                }
                string path = req.Url.AbsolutePath;
                string query = req.Url.Query.TrimStart('?');
                var headers = new List<string[]>();
                foreach (string name in req.Headers.AllKeys)
                    headers.Add(new[] { name, req.Headers[name] });

                string contentType;
                int status;
                string[][] replyHeaders;
                byte[] reply;
                SiteHost host = site.Get();
                try
                {
                    reply = host.Process(req.HttpMethod, path, query, headers.ToArray(), body,
                                         out status, out contentType, out replyHeaders);
                }
                catch (AppDomainUnloadedException)
                {
                    site.Unloaded(host);
                    reply = site.Get().Process(req.HttpMethod, path, query, headers.ToArray(), body,
                                               out status, out contentType, out replyHeaders);
                }
                ctx.Response.StatusCode = status;
                if (contentType != null) ctx.Response.ContentType = contentType;
                foreach (var h in replyHeaders)
                    if (!WebHeaderCollection.IsRestricted(h[0], true)) ctx.Response.AppendHeader(h[0], h[1]);
                ctx.Response.ContentLength64 = reply.Length;
                ctx.Response.OutputStream.Write(reply, 0, reply.Length);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex);
                // A host error returns a bare 500 with no body, unlike an ASP.NET error page
                // served by IIS.
                try { ctx.Response.StatusCode = 500; } catch { }
            }
            finally
            {
                try { ctx.Response.Close(); } catch { }
            }
        }
    }

    /// <summary>Lives in the ASP.NET application domain and runs one request at a time through HttpRuntime.</summary>
    public class SiteHost : MarshalByRefObject
    {
        public override object InitializeLifetimeService() { return null; }

        public byte[] Process(string verb, string path, string query, string[][] headers, byte[] body,
                              out int status, out string contentType, out string[][] replyHeaders)
        {
            string appPath = HttpRuntime.AppDomainAppVirtualPath.TrimEnd('/');
            string page = path.StartsWith(appPath + "/", StringComparison.OrdinalIgnoreCase)
                ? path.Substring(appPath.Length + 1) : path.TrimStart('/');
            var wr = new Request(page, query, verb, headers, body);
            HttpRuntime.ProcessRequest(wr);
            wr.Done.WaitOne();
            status = wr.Status;
            contentType = wr.ContentType;
            replyHeaders = wr.Headers.ToArray();
            return wr.Output.ToArray();
        }
    }

    /// <summary>The worker request: passes verb, headers and body in; collects status, headers and body.</summary>
    public class Request : SimpleWorkerRequest
    {
        readonly string verb;
        readonly string[][] headers;
        readonly byte[] body;
        public readonly MemoryStream Output = new MemoryStream();
        public readonly ManualResetEvent Done = new ManualResetEvent(false);
        public int Status = 200;
        public string ContentType;
        public readonly List<string[]> Headers = new List<string[]>();

        public Request(string page, string query, string verb, string[][] headers, byte[] body)
            : base(page, query, TextWriter.Null)
        {
            this.verb = verb;
            this.headers = headers;
            this.body = body;
        }

        string Header(string name)
        {
            foreach (var h in headers)
                if (string.Equals(h[0], name, StringComparison.OrdinalIgnoreCase)) return h[1];
            return null;
        }

        public override string GetHttpVerbName() { return verb; }
        public override string GetKnownRequestHeader(int index)
        {
            return Header(GetKnownRequestHeaderName(index));
        }
        public override string GetUnknownRequestHeader(string name) { return Header(name); }
        public override string[][] GetUnknownRequestHeaders()
        {
            var list = new List<string[]>();
            foreach (var h in headers)
                if (GetKnownRequestHeaderIndex(h[0]) < 0) list.Add(h);
            return list.ToArray();
        }
        public override byte[] GetPreloadedEntityBody() { return body; }
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }
        public override int ReadEntityBody(byte[] buffer, int size) { return 0; }
        public override string GetLocalAddress() { return "127.0.0.1"; }
        public override string GetRemoteAddress() { return "127.0.0.1"; }

        /// <summary>
        /// The status description is dropped, so HttpListener sends its default reason phrase
        /// rather than the one ASP.NET chose.
        /// </summary>
        public override void SendStatus(int statusCode, string statusDescription) { Status = statusCode; }
        public override void SendKnownResponseHeader(int index, string value)
        {
            if (index == HeaderContentType) ContentType = value;
            else Headers.Add(new[] { GetKnownResponseHeaderName(index), value });
        }
        public override void SendUnknownResponseHeader(string name, string value)
        {
            if (string.Equals(name, "Content-Type", StringComparison.OrdinalIgnoreCase)) ContentType = value;
            else Headers.Add(new[] { name, value });
        }
        /// <summary>
        /// Output is collected in memory and sent only after EndOfRequest, together with
        /// FlushResponse doing nothing. IIS, by contrast, sends flushed output to the client as the
        /// page writes it.
        /// </summary>
        public override void SendResponseFromMemory(byte[] data, int length) { Output.Write(data, 0, length); }
        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            using (var fs = File.OpenRead(filename))
            {
                fs.Seek(offset, SeekOrigin.Begin);
                var buf = new byte[length < 0 ? fs.Length - offset : length];
                int n = fs.Read(buf, 0, buf.Length);
                Output.Write(buf, 0, n);
            }
        }
        public override void FlushResponse(bool finalFlush) { }
        public override void EndOfRequest() { Done.Set(); }
    }
}
