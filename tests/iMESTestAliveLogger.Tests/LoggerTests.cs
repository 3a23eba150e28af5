/*
 * Tests the heartbeat logger by reaching its private timer through reflection, cutting the
 * one-minute interval to 200 ms, and polling the day's status file until the expected lines
 * appear. The test checks that a recorded exception shows up in exactly one fail line, after which
 * lines go back to success. It also checks that a day log backdated 40 days is deleted while
 * another file of the same age stays. Dispose stops the timer, waits for a write that may be in
 * progress, and removes the whole Logs folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Xunit;
using iMESTestAliveLogger;

// Logger writes <program folder>\Logs\Sys_State (MONO_IOMAP=all maps it to Logs/Sys_State).
public class LoggerTests : IDisposable
{
    static readonly string LogDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", "Sys_State");
    static string Today => Path.Combine(LogDir, string.Format("Sys_State_{0:yyyy-MM-dd}.txt", DateTime.Now));
    System.Timers.Timer timer;

    // The interval is whole minutes; the test shortens the running timer to keep to seconds.
    Logger Start()
    {
        var logger = new Logger(0);
        // The field name must match the logger's private field; otherwise GetValue fails on a null
        // field and the test stops here.
        timer = (System.Timers.Timer)typeof(Logger).GetField("TimerWriteLog", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(logger);
        Assert.Equal(60000d, timer.Interval);
        timer.Interval = 200;
        return logger;
    }

    static string[] WaitForLines(Func<string[], bool> done)
    {
        // Polls every 50 ms for up to 20 seconds. An IOException while the logger has the file
        // open is ignored and retried on the next poll. The last lines read are returned even on
        // timeout, so the asserts show what was seen.
        var stop = DateTime.Now.AddSeconds(20);
        string[] lines = new string[0];
        while (DateTime.Now < stop)
        {
            try { lines = File.Exists(Today) ? File.ReadAllLines(Today) : new string[0]; } catch (IOException) { }
            if (done(lines)) break;
            Thread.Sleep(50);
        }
        return lines;
    }

    public void Dispose()
    {
        timer?.Stop();
        timer?.Dispose();
        // Gives a tick that has already started time to finish writing before the folder is
        // deleted.
        Thread.Sleep(300);
        var logs = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs");
        if (Directory.Exists(logs)) Directory.Delete(logs, true);
    }

    [Fact]
    public void Heartbeat_writes_success_then_the_recorded_failure_once_and_drops_month_old_logs()
    {
        Directory.CreateDirectory(LogDir);
        var old = Path.Combine(LogDir, "Sys_State_2000-01-01.txt");
        var other = Path.Combine(LogDir, "notes.txt");
        File.WriteAllText(old, "old");
        File.WriteAllText(other, "kept");
        // Both files are backdated 40 days; only the one named like a day log is expected to be
        // removed.
        File.SetLastWriteTime(old, DateTime.Now.AddDays(-40));
        File.SetLastWriteTime(other, DateTime.Now.AddDays(-40));

        var logger = Start();
        var lines = WaitForLines(l => l.Length >= 1);
        Assert.EndsWith("| System Status: success", lines[0]);

        logger.LogExceptionMessages("DB connect failed");
        // Waits until at least one line follows the first fail line, which shows the failure was
        // not written again on the next tick.
        lines = WaitForLines(l => l.SkipWhile(x => !x.Contains("fail")).Count() >= 2);
        timer.Stop();
        var fail = lines.Where(x => x.Contains("fail")).ToArray();
        Assert.Single(fail);
        Assert.EndsWith("| System Status: fail | Exception:DB connect failed", fail[0]);
        Assert.EndsWith("| System Status: success", lines.Last());

        Assert.False(File.Exists(old));
        Assert.True(File.Exists(other));
    }
}
