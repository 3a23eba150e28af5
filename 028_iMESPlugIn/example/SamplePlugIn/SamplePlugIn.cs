using System;
using System.Collections.Generic;
using System.IO;
using iMESCIO.PIO.Plugin;

namespace SamplePlugIn
{
    /// <summary>A business rule at point "LotCheck": logs each call to the file given as first parameter; cancels when asked to.</summary>
    public class LotCheckRule : ICommonPlugin
    {
        public string PlugInPoint => "LotCheck";

        public object BeforeExecut(ref bool Cancel, object[] Parameters)
        {
            File.AppendAllText((string)Parameters[0], "LotCheckRule.Before " + Parameters[1] + "\n");
            Cancel = (string)Parameters[1] == "cancel";
            return "checked " + Parameters[1];
        }

        public object AfterExecut(object[] Parameters)
        {
            File.AppendAllText((string)Parameters[0], "LotCheckRule.After\n");
            return Parameters.Length;
        }
    }

    /// <summary>A rule at point "LotAudit": logs each call.</summary>
    public class LotAuditRule : ICommonPlugin
    {
        public string PlugInPoint => "LotAudit";

        public object BeforeExecut(ref bool Cancel, object[] Parameters)
        {
            File.AppendAllText((string)Parameters[0], "LotAuditRule.Before\n");
            return null;
        }

        public object AfterExecut(object[] Parameters)
        {
            File.AppendAllText((string)Parameters[0], "LotAuditRule.After\n");
            return null;
        }
    }

    /// <summary>The adapter "chkPassword" (plugin/AdapterSetting.xml): a password passes with at least 8 characters.</summary>
    public class PasswordAdapter
    {
        public IDictionary<string, object> CheckPassword(object[] Input)
        {
            return new Dictionary<string, object> { { "Result", Convert.ToString(Input[1]).Length >= 8 } };
        }
    }
}
