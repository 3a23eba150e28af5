using System;
using System.IO;
using System.Web;
using System.Xml;
using iMESUserManager;

namespace MESws
{
    /// <summary>Login sessions, login check, groups and user level: handed on to 012's clsUSRLoginInfo and clsUSRSecurity.</summary>
    public class wsUSR : wsBase
    {
        /// <summary>009's session check: the login-info rows of a computer [and session] as a DataSet in the return value.</summary>
        public string LoadLoginInfo(string InXml)
        {
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                using (var o = new clsUSRLoginInfo())
                    return Success(doc, o.LoadLoginInfo(Param(doc, "sessionid"), Param(doc, "userno"), Param(doc, "computername")));
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        /// <summary>Log-out: deletes the session rows of a session and/or computer (spelled as the clients call it).</summary>
        public string ClearLofinInfo(string InXml)
        {
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                using (var o = new clsUSRLoginInfo())
                    o.ClearLoginInfo(Param(doc, "sessionid"), Param(doc, "userno"), Param(doc, "computername"));
                return Success(doc);
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        /// <summary>Keeps only this user's session on the computer.</summary>
        public string SyncLofinInfo(string InXml)
        {
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                using (var o = new clsUSRLoginInfo())
                    o.SyncLoginInfo(Param(doc, "computername", true), Param(doc, "userno", true), Param(doc, "sessionid", true));
                return Success(doc);
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        public string RefreshIdleTime(string InXml)
        {
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                using (var o = new clsUSRLoginInfo())
                    o.RefreshIdleTime(Param(doc, "sessionid", true));
                return Success(doc);
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        /// <summary>The login check of 012, behind its licence check (LicenseKeyPath in Web.config).</summary>
        public string ChkUserSecurity(string InXml)
        {
            XmlDocument doc = null;
            try
            {
                doc = Load(InXml);
                string computer = Param(doc, "computername");
                if (computer == velvaNex.Base.iMESConst.defString) computer = velvaNex.Base.iMESComXML.GetXMLCurComputer(doc);
                using (var o = new clsUSRSecurity())
                    return Success(doc, o.ChkUserSecurity(Param(doc, "userno", true), Param(doc, "password", true),
                                                          computer, Param(doc, "sessionid", true), LicenseKeyPath()));
            }
            catch (Exception ex) { return Fail(ex, doc); }
        }

        /// <summary>015: is the user in the group (tblUSRUserGroup, GroupType 0).</summary>
        public bool IdentityUserInGroup(string UserNo, string GroupNo)
        {
            using (var o = new clsUSRSecurity())
                return o.ChkGroupUser(GroupNo, UserNo, 0);
        }

        public int LoadUserLevel_UltraGrid(string UserNo)
        {
            using (var o = new clsUSRSecurity())
                return o.GetUserLevel(UserNo);
        }

        /// <summary>The Test operation: 012's connection and user test.</summary>
        internal static string Test(string UserNo)
        {
            using (var o = new clsUSRSecurity())
                return o.Test(UserNo);
        }

        static string LicenseKeyPath()
        {
            string p = new velvaNex.Settings.AppSettings()["LicenseKeyPath"] as string ?? "";
            return Path.IsPathRooted(p) ? p : Path.Combine(HttpRuntime.AppDomainAppPath ?? AppDomain.CurrentDomain.BaseDirectory, p);
        }
    }
}
