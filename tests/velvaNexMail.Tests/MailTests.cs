/*
 * Sends mail through iMESMail to a local SMTP sink and reads back the .eml files it writes,
 * checking sender, recipients, body, attachments and which attachment files are removed
 * afterwards. xUnit builds a new instance for each test, so each test gets its own upload
 * directory, and Dispose deletes that directory together with every .eml file that Received
 * matched. Subjects carry a Guid, so a test only picks up its own mail. Hello captures the first
 * bytes of a TLS handshake from a listener that never answers, to check which protocol version a
 * send offers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.VisualBasic;
using MimeKit;
using Xunit;
using velvaNex.Mail;

// Needs the SMTP sink of .ci/services (.ci/smtp-sink.py): 127.0.0.1:2525, messages stored in /tmp/mes-mail.
public class MailTests : IDisposable
{
    /// <summary>
    /// Environment variables override the sink's port and mail directory; the defaults match the
    /// sink noted above.
    /// </summary>
    static readonly int Port = int.Parse(Environment.GetEnvironmentVariable("MES_SMTP_PORT") ?? "2525");
    static readonly string MailDir = Environment.GetEnvironmentVariable("MES_MAIL_DIR") ?? "/tmp/mes-mail";
    readonly string upload = Path.Combine(Path.GetTempPath(), "mes_upload_" + Guid.NewGuid().ToString("N"));
    readonly List<string> stored = new List<string>();

    public MailTests() { Directory.CreateDirectory(upload); }

    public void Dispose()
    {
        Directory.Delete(upload, true);
        foreach (var f in stored) File.Delete(f);
    }

    MimeMessage Received(string subject)
    {
        // Polls for up to 10 seconds, every 100 ms, since the sink writes the file some time after
        // the send returns; the subject must match exactly.
        var stop = DateTime.Now.AddSeconds(10);
        while (DateTime.Now < stop)
        {
            foreach (var f in Directory.GetFiles(MailDir, "*.eml"))
            {
                var m = MimeMessage.Load(f);
                if (m.Subject == subject) { stored.Add(f); return m; }
            }
            Thread.Sleep(100);
        }
        // Reached only when no matching mail appears before the deadline.
        throw new Exception("no mail with subject " + subject + " in " + MailDir);
    }

    string Upload(string name, string text)
    {
        File.WriteAllText(Path.Combine(upload, name), text);
        return Path.Combine(upload, name);
    }

    [Fact]
    public void Send_delivers_a_mail_with_its_attachments()
    {
        var subject = "Lot L001 on hold " + Guid.NewGuid().ToString("N");
        Upload("spc.csv", "LotNo;Value;L001;12.5");
        var to = new Collection(); to.Add("qa@example.com");
        var cc = new Collection(); cc.Add("pe@example.com");
        var files = new Collection(); files.Add("spc.csv");

        // files holds names relative to the upload directory, while note.txt with its bytes
        // becomes a further in-memory attachment; the check below expects file attachments first,
        // then the named bytes.
        iMESMail.Send("127.0.0.1", Port, "mes@example.com", "MES", "N/A", "", 0, subject, "<b>OOC</b>", to,
            cc, files, upload, "note.txt", System.Text.Encoding.UTF8.GetBytes("memo"));

        var m = Received(subject);
        Assert.Equal("\"MES\" <mes@example.com>", m.From.ToString());
        Assert.Equal("qa@example.com", m.To.Mailboxes.Single().Address);
        Assert.Equal("pe@example.com", m.Cc.Mailboxes.Single().Address);
        Assert.Equal("<b>OOC</b>", m.HtmlBody);
        var att = m.Attachments.OfType<MimePart>().ToList();
        Assert.Equal(new[] { "spc.csv", "note.txt" }, att.Select(a => a.FileName));
        using (var s = new MemoryStream()) { att[0].Content.DecodeTo(s); Assert.Equal("LotNo;Value;L001;12.5", System.Text.Encoding.UTF8.GetString(s.ToArray())); }
        Assert.True(File.Exists(Path.Combine(upload, "spc.csv")));   // the synchronous send leaves the file
    }

    [Fact]
    public async System.Threading.Tasks.Task Async_send_reports_to_its_callback_and_removes_attachment_files_sent_or_not()
    {
        var subject = "async " + Guid.NewGuid().ToString("N");
        var infos = new List<MESSentInfo>();
        var mail = new iMESMail("127.0.0.1", Port) { Mail = "mes@example.com", User = "N/A", Password = "x" };
        // AdditionMessage entries are passed back unchanged in the MESSentInfo given to the
        // callback.
        mail.AdditionMessage["LotNo"] = "L001";
        var sent = Upload("a.txt", "a");
        await mail.SendMailAsync(i => infos.Add(i), new List<string> { "qa@example.com" }, subject, "body",
            null, new List<MESAttachment> { new MESAttachment("a.txt", sent) });

        // nothing listens on port 1: the failure goes to the callback, not to the caller
        var refused = new iMESMail("127.0.0.1", 1) { SecureSocketOptions = 0 };
        var unsent = Upload("b.txt", "b");
        await refused.SendMailAsync(i => infos.Add(i), new List<string> { "qa@example.com" }, subject + " refused", null,
            null, new List<MESAttachment> { new MESAttachment("b.txt", unsent) });

        // Both sends are awaited one after the other, so index 0 is the delivered mail and index 1
        // the refused one.
        Assert.True(infos[0].Success);
        Assert.Null(infos[0].Exception);
        Assert.Equal("L001", infos[0].AdditionMessage["LotNo"]);
        Assert.Equal("a.txt", infos[0].Attachments.Single().FileName);
        Assert.Equal("a.txt", Received(subject).Attachments.OfType<MimePart>().Single().FileName);
        Assert.False(infos[1].Success);
        Assert.NotNull(infos[1].Exception);
        // Both attachment files are gone, whether the mail was delivered or not.
        Assert.False(File.Exists(sent));
        Assert.False(File.Exists(unsent));

        // The static send removes the uploaded files and leaves the caller's own.
        var to = new Collection(); to.Add("qa@example.com");
        var files = new Collection(); files.Add("c.txt");
        Upload("c.txt", "c");
        var own = Upload("own.txt", "own");
        // Files named in the collection are taken from the upload directory and deleted after
        // sending; the dtAttach file is sent but kept.
        await iMESMail.SendAsync(i => infos.Add(i), null, "127.0.0.1", Port, "mes@example.com", "MES", "N/A", "", 0, subject + " static", "body", to,
            null, files, upload, dtAttach: new List<MESAttachment> { new MESAttachment("own.txt", own) });
        Assert.True(infos[2].Success);
        Assert.Equal(new[] { "c.txt", "own.txt" }, Received(subject + " static").Attachments.OfType<MimePart>().Select(a => a.FileName));
        Assert.False(File.Exists(Path.Combine(upload, "c.txt")));
        Assert.True(File.Exists(own), "the caller's file is kept");
    }

    /// <summary>The first bytes a client sends to a listener on this machine: its TLS ClientHello.</summary>
    static async System.Threading.Tasks.Task<byte[]> Hello(Func<int, System.Threading.Tasks.Task> send)
    {
        // Port 0 lets the system choose a free port, which is read back from LocalEndpoint.
        var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
        listener.Start();
        var accept = System.Threading.Tasks.Task.Run(() =>
        {
            using (var c = listener.AcceptTcpClient())
            {
                var b = new byte[11];
                // Read may return fewer bytes than asked, so the loop runs until all 11 are in;
                // disposing the client then drops the connection, and the handshake fails.
                for (int n = 0; n < b.Length; ) n += c.GetStream().Read(b, n, b.Length - n);
                return b;
            }
        });
        // The send must fail, as no TLS server ever answers; only then are the listener stopped
        // and the captured bytes returned.
        await Assert.ThrowsAnyAsync<Exception>(() => send(((System.Net.IPEndPoint)listener.LocalEndpoint).Port));
        listener.Stop();
        return await accept;
    }

    [Fact]
    public async System.Threading.Tasks.Task The_protocols_set_are_the_ones_the_handshake_offers()
    {
        var to = new List<string> { "qa@example.com" };
        var infos = new List<MESSentInfo>();
        // a handshake record (0x16) holding a ClientHello (1) of TLS 1.1 (3, 2)
        var tls11 = new byte[] { 0x16, 1, 3, 2 };
        // SendMail is synchronous, so it is wrapped in Task.Run to give Hello a task.
        var sync = await Hello(port => System.Threading.Tasks.Task.Run(() =>
            new iMESMail("127.0.0.1", port) { SecureSocketOptions = 2, SslProtocols = System.Security.Authentication.SslProtocols.Tls11 }.SendMail(to, "tls")));
        // Bytes 0, 5, 9 and 10 are the record type, handshake type and the two bytes of the client
        // version.
        Assert.Equal(tls11, new[] { sync[0], sync[5], sync[9], sync[10] });
        var async = await Hello(async port =>
        {
            await new iMESMail("127.0.0.1", port) { SecureSocketOptions = 2, SslProtocols = System.Security.Authentication.SslProtocols.Tls11 }.SendMailAsync(i => infos.Add(i), to, "tls");
            // The async send reports its failure through the callback instead of throwing, so the
            // lambda rethrows that exception to make Hello's assertion hold.
            throw infos.Single().Exception;
        });
        Assert.Equal(tls11, new[] { async[0], async[5], async[9], async[10] });
    }
}
