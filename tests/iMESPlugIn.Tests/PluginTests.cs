/*
 * Runs sample plugins through the PluginManager_BR and PluginManager_WIP handlers, and adapters
 * through AdapterHandler. Asking for a handler reads or writes ControlInfo.json in the plugin
 * folder, and the plugins write their calls to the log file passed as an argument, which the tests
 * compare. Each test gets its own temporary log, deleted on Dispose.
 */
using System;
using System.Collections;
using System.IO;
using iMESPlugIn;
using iMESPlugIn.Adapter;
using iMESPlugIn.Plugin;
using Xunit;

public class PluginTests : IDisposable
{
    /// <summary>
    /// GetTempFileName creates the file empty, so the log holds only what the plugins write.
    /// </summary>
    private readonly string Log = Path.GetTempFileName();

    public void Dispose() => File.Delete(Log);

    /// <summary>
    /// Plugin folders sit under plugin/&lt;name&gt; in the test's base directory.
    /// </summary>
    private static string PluginDir(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "plugin", name);

    [Fact]
    public void Plugins_are_found_cached_and_run_with_their_arguments()
    {
        IPluginHandler handler = PluginManager_BR.GetInstance().GetPluginHandler("LotCheck");

        // One registered class answers LotCheck, and the scan left it in the folder's
        // ControlInfo.json.
        Assert.Single(handler.IoCInfo);
        string cache = File.ReadAllText(Path.Combine(PluginDir("BusinessRule"), "ControlInfo.json"));
        Assert.Contains("SamplePlugIn.LotCheckRule", cache);

        // Start calls the rule's Before with the argument; End calls its After, which returns 2.
        HandleResult before = handler.ExecutePlugin(EntryPoint.Start, Log, "LOT-1");
        HandleResult after = handler.ExecutePlugin(EntryPoint.End, Log, "LOT-1");

        Assert.Equal(ExecuteResult.Normal, before.ExecuteStatus);
        Assert.Equal("checked LOT-1", before.ReturnValue);
        Assert.Equal(2, after.ReturnValue);
        Assert.Equal("LotCheckRule.Before LOT-1\nLotCheckRule.After\n", File.ReadAllText(Log));
    }

    [Fact]
    public void A_cancelling_plugin_is_reported_and_the_multi_run_runs_every_entry()
    {
        // The cached control list holds two rules for one point, the cancelling one first.
        string dll = Path.Combine(PluginDir("WIP"), "SamplePlugIn.dll");
        // Written before GetPluginHandler, so the handler reads these two entries from the cache.
        File.WriteAllText(Path.Combine(PluginDir("WIP"), "ControlInfo.json"),
            "[{\"Identification\":\"LotCheck\",\"AssemblyPath\":\"" + dll + "\",\"Class\":\"SamplePlugIn.LotCheckRule\"}," +
            "{\"Identification\":\"LotCheck\",\"AssemblyPath\":\"" + dll + "\",\"Class\":\"SamplePlugIn.LotAuditRule\"}]");
        IPluginHandler handler = PluginManager_WIP.GetInstance().GetPluginHandler("LotCheck");

        Assert.Equal(ExecuteResult.Cancel, handler.ExecutePlugin(EntryPoint.Start, Log, "cancel").ExecuteStatus);
        // Empties the log so only the multi run's lines remain.
        File.WriteAllText(Log, "");
        handler.ExecuteMultiPlugin(EntryPoint.Start, Log, "cancel");
        // LotAuditRule still runs after LotCheckRule cancels.
        Assert.Equal("LotCheckRule.Before cancel\nLotAuditRule.Before\n", File.ReadAllText(Log));
    }

    [Fact]
    public void An_unknown_point_rescans_and_is_not_executed()
    {
        IPluginHandler handler = PluginManager_BR.GetInstance().GetPluginHandler("NoSuchPoint");

        // An unknown identification finds no classes, so nothing runs and the result is
        // NotExecute.
        Assert.Empty(handler.IoCInfo);
        Assert.Equal(ExecuteResult.NotExecute, handler.ExecutePlugin(EntryPoint.Start, Log, "x").ExecuteStatus);
    }

    [Fact]
    public void An_adapter_named_in_AdapterSetting_xml_is_found_without_regard_to_case()
    {
        var adapter = new AdapterHandler();

        // The arguments go as one array inside the outer array. The adapter is matched by name
        // regardless of case, and its result is a dictionary.
        Assert.IsAssignableFrom<IDictionary>(adapter.ExecAdapter("CHKPASSWORD", new object[] { new object[] { "U1", "longenough" } }));
        // An adapter that is not found yields null.
        Assert.Null(adapter.ExecAdapter("noSuchAdapter", new object[] { }));
    }
}
