/*
 * Each Run call starts one chromium process and blocks until its standard output closes.
 */
using System;
using System.Diagnostics;
using System.IO;

/// <summary>
/// Headless Chromium on a page, with a profile of its own: returns what it prints (e.g. --dump-dom).
/// Shared by iMESChart.Tests and CoreDataObject.Web.Tests.
/// </summary>
internal static class Chromium
{
    public static string Run(string what, string url)
    {
        // A new GUID-named profile per call keeps runs from sharing browser state; the finally
        // deletes it.
        string profile = Path.Combine(Path.GetTempPath(), "mes-tests-chromium-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(profile);
        try
        {
            var psi = new ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-quic --no-first-run" +
                " --disable-background-networking --disable-component-update --disable-sync --user-data-dir=" + profile +
                " --window-size=800,500 --virtual-time-budget=3000 --allow-file-access-from-files " + what + " " + url)
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            using (var p = Process.Start(psi))
            {
                // Standard error is drained and discarded asynchronously, so a full error pipe
                // cannot stall the process while standard output is read.
                p.ErrorDataReceived += (s, e) => { };
                p.BeginErrorReadLine();
                string output = p.StandardOutput.ReadToEnd();
                // ReadToEnd returns once output closes. The process then gets up to 60 s to exit
                // before it is killed, and whatever was printed is returned either way.
                if (!p.WaitForExit(60000)) p.Kill();
                return output;
            }
        }
        finally { Directory.Delete(profile, true); }
    }
}
