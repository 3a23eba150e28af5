/*
 * The clsDBCom constructor reads the SupportLongType and Split1to1 settings into static flags on
 * modCustomization. Its properties then read those flags back, so each new instance overwrites
 * values shared by the whole process.
 */
using velvaNex.Settings;

namespace velvaNex.Settings
{
    /// <summary>
    /// define common properties for database actions. 
    /// destinated for sure database supports (1to1 or long type) if such functions exist. 
    /// </summary>
    public class clsDBCom
    {
        public clsDBCom()
        {
            AppSettings setting = new AppSettings();
            modCustomization.blnSupportLongType = setting.GetSupportLongType();
            // Long-type support is forced on for any configured database type other than "oracle",
            // including a missing type. For example, false with "sqlserver" becomes true, while
            // false with "oracle" stays false.
            if (!modCustomization.blnSupportLongType && setting.GetDataBaseType() != "oracle")
            {
                modCustomization.blnSupportLongType = true;
            }
            modCustomization.blnSplit1to1 = setting.GetSplit1to1();
        }

        public bool DBSupportLongType
        {
            get
            {
                return modCustomization.blnSupportLongType ;
            }
        }


        /// <summary>
        /// Returns the fixed user number from modCustomization, not a configured value.
        /// </summary>
        public string MESUserNo
        {
            get
            {
                string tmpstr = modCustomization.defUserNo;
                return tmpstr;
            }
        }

        public string MESPassword
        {
            get
            {
                string tmpstr = modCustomization.defPassword;
                return tmpstr;
            }
        }

        public bool Split1To1
        {
            get
            {
                return modCustomization.blnSplit1to1;
            }
        }

    }

    /// <summary>
    /// nobody should reference to this file's methods or variables.
    /// </summary>
    internal static class modCustomization
    {
        internal const string defUserNo = "IMES";
        internal const string defPassword = "<MES_PASSWORD>";

        /// <summary>
        /// These flags are process-wide and hold whatever the most recently constructed clsDBCom
        /// wrote; they stay false until one is constructed.
        /// </summary>
        internal static bool blnSupportLongType = false;

        internal static bool blnSplit1to1   = false;
    }

}
