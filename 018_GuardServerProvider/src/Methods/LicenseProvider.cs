/*
 * Builds the license file path and answers license checks, where both CheckLicense overloads
 * return a new info with status NotUseGuardServer.
 */
using GuardServerProvider.Class;
using System;
using System.IO;

namespace GuardServerProvider.Methods
{
    public class LicenseProvider
    {
        const string license_file = "iMESLicenses.licx";

        internal static string Correct_Path(string path)
        {
            // Appends the file name unless the path already ends with it, e.g. "C:\lic" becomes
            // "C:\lic\iMESLicenses.licx" on Windows, while a null path throws.
            if (path.EndsWith(license_file)) return path; else return Path.Combine(path, license_file);
        }

        public static GuardServerInfo CheckLicense(string licensePath, string gsConfigPath)
        {
            //20170414 於系統啟動時執行，由於沒有利用到任何的License機制，亦不執行sync server及GS，故無需發exception break執行
            return new GuardServerInfo()
            {
                Status = LicenseCode.NotUseGuardServer
            };
        }
        public static GuardServerInfo CheckLicense(string licensePath, string gsConfigPath, string userid)
        {
            return new GuardServerInfo()
            {
                Status = LicenseCode.NotUseGuardServer
            };
        }
    }
}
