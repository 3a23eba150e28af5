/*
 * Checks that LicenseProvider.CheckLicense, called with and without a third argument, reports
 * NotUseGuardServer with a non-empty message when given a folder that does not exist.
 */
using System.IO;
using Xunit;
using GuardServerProvider.Class;
using GuardServerProvider.Methods;

public class CheckLicenseTests
{
    [Fact]
    public void CheckLicense_reports_no_guard_server_which_012_lets_pass()
    {
        var missing = Path.Combine(Path.GetTempPath(), "no_such_licence_dir");
        foreach (var info in new[] { LicenseProvider.CheckLicense(missing, missing), LicenseProvider.CheckLicense(missing, missing, "U01") })
        {
            Assert.Equal(LicenseCode.NotUseGuardServer, info.Status);
            Assert.False(string.IsNullOrEmpty(info.Message));
        }
    }
}
