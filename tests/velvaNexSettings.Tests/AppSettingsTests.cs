using Xunit;
using velvaNex.Settings;

// Settings come from this assembly's App.config (velvaNexSettings.Tests.dll.config).
public class AppSettingsTests
{
    [Fact]
    public void Connection_string_gets_the_decoded_database_password()
    {
        var s = new AppSettings();
        Assert.Equal("oracle", s.GetDataBaseType());
        Assert.Equal("MES", s.GetDataBaseOwner());
        Assert.Equal("mes", s.GetDBPassword());
        Assert.Equal("Data Source=127.0.0.1:1521/MES;User Id=mes;Password=mes", s.GetConnectionString());
        Assert.Equal("MSMQ", s.GetMQType());
        Assert.Equal("Data Source=127.0.0.1:1521/MES;User Id=mes;Password=mes", s.GetConnectionString_DY("ConnectionString", "DatabasePassword"));
    }

    [Fact]
    public void Password_rules_by_database_type_and_decoding()
    {
        var s = new AppSettings();
        // a password that does not decode, or a missing one, becomes "sa"
        Assert.Equal("Server=127.0.0.1;Database=erp;User Id=erp;Password=sa", s.GetConnectionString_ERP());
        Assert.Equal("sa", s.GetDBPassword_DY("NoSuchKey"));
        // msaccess takes no password
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=report.mdb", s.GetReportConnectionString());
        // an explicit type decides over the configured one
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=report.mdb;Password=mes", s.GetReportConnectionString("oracle"));
        Assert.Equal("Data Source=report.mdb;", AppSettings.GetConnectionString_LOB("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=report.mdb"));
    }

    [Fact]
    public void Flags_read_true_only_from_boolean_text_and_long_type_is_kept_off_for_oracle_only()
    {
        var s = new AppSettings();
        Assert.True(s.GetSplit1to1());
        Assert.False(s.GetSupportLongType());   // "yes" is no boolean text
        Assert.False(s.GetTransactionLog());    // missing
        var db = new clsDBCom();
        Assert.False(db.DBSupportLongType);     // oracle keeps the configured value
        Assert.True(db.Split1To1);
    }
}
