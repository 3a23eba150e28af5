/*
 * Tests MESLog against NLog's in-memory target. Configure installs a new process-wide
 * configuration whose memory target prints logger, level, message and three event properties, and
 * it adds any extra targets given. The first test checks that WriteLog logs under the given name,
 * passes the caller, and takes NameSpace from the part of the logger name before the first dot,
 * ahead of a caller-supplied value. The second test checks that constructing a MESLog fills in the
 * connection strings of the configured database targets.
 */
using System.Collections.Generic;
using NLog;
using NLog.Config;
using NLog.Layouts;
using NLog.Targets;
using Xunit;
using obvaBex;

// All tests set NLog's process-wide configuration, so they stay in this one class (run one after another).
public class MESLogTests
{
    static MemoryTarget Configure(params Target[] more)
    {
        var config = new LoggingConfiguration();
        var memory = new MemoryTarget("mem") { Layout = "${logger}|${level}|${message}|${event-properties:caller}|${event-properties:NameSpace}|${event-properties:lot}" };
        config.AddRuleForAllLevels(memory);
        foreach (var t in more) config.AddTarget(t);
        LogManager.Configuration = config;
        return memory;
    }

    [Fact]
    public void WriteLog_logs_through_NLog_with_caller_and_namespace()
    {
        var memory = Configure();
        var props = new Dictionary<string, string> { { "lot", "L001" }, { "NameSpace", "overwritten" } };
        new MESLog("iMESSql.Execute").WriteLog("select 1", obvaBexLevel.Warn, props, null, "ExecuteSQLQuery");
        new MESLog().WriteLog("plain", obvaBexLevel.Trace);
        // A MESLog made without a name logs as "General"; properties that were not given print as
        // empty.
        Assert.Equal(new[] { "iMESSql.Execute|Warn|select 1|ExecuteSQLQuery|iMESSql|L001", "General|Trace|plain||General|" }, memory.Logs);
    }

    [Fact]
    public void Database_targets_get_a_connection_string_with_the_decoded_password()
    {
        var sql = new DatabaseTarget("sql") { DBProvider = "System.Data.SqlClient", DBHost = "127.0.0.1", DBDatabase = "mes", DBUserName = "mes", DBPassword = "==QVTFUO" };
        var ora = new DatabaseTarget("ora") { DBProvider = "Oracle.ManagedDataAccess.Client", DBHost = "127.0.0.1/MES", DBUserName = "mes", DBPassword = "not encoded" };
        var noPwd = new DatabaseTarget("nopwd") { DBProvider = "System.Data.SqlClient", DBHost = "127.0.0.1", DBDatabase = "mes", DBUserName = "mes" };
        Configure(sql, ora, noPwd);

        // Only the construction matters here, because it rewrites the ConnectionString of the
        // database targets in the current configuration.
        new MESLog("General");

        // The first target's stored password is expected to appear decoded. A target without a
        // database name gets no Initial Catalog part.
        Assert.Equal("Data Source = '127.0.0.1'; Initial Catalog = 'mes'; User ID = 'mes'; Password = mes", ((SimpleLayout)sql.ConnectionString).Text);
        // a password that does not decode is used as it stands
        Assert.Equal("Data Source = '127.0.0.1/MES'; User ID = 'mes'; Password = not encoded", ((SimpleLayout)ora.ConnectionString).Text);
        // a target without a password no longer stops every logger from being made
        Assert.Equal("Data Source = '127.0.0.1'; Initial Catalog = 'mes'; User ID = 'mes'; Password = ", ((SimpleLayout)noPwd.ConnectionString).Text);
    }
}
