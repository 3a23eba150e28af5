/*
 * Holds compile-time constants that identify the assembly, its product name, its design-time
 * assembly and its string resource base name, for other code in the namespace to reference.
 */
namespace Infragistics.Win.UltraWinGauge
{
    internal 
	
	
	
    
	class AssemblyRef
    {
		internal const string	AssemblyPrefix          = "Fensarix";

        private const string    AssemblyVersionString	= "Version=19.1.20191.294, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";

		internal const string	AssemblyProductString   = "Fensarix.Win.UltraWinGauge.v19.1";

        /// <summary>
        /// The version, culture and public key token here repeat AssemblyVersionString word for
        /// word, so a change to one needs the same change to the other.
        /// </summary>
        public const string GaugeDesignDll              = "Fensarix.Win.UltraGauge.v19.1.Design, Version=19.1.20191.294, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";

        public const string StringsResourceName         = "Infragistics.Win.UltraWinGauge.Core.Strings";

		internal const string BuildConfig	= "Release";

		internal const string BuildSuffix	= 
            ""
			;

        // This class holds only constants; the private constructor prevents instantiation.
        private AssemblyRef()
        {
        }

    }
}
