/*
 * Defines an exception that carries a license status code, and the enum of those codes, where
 * several extra names share the values of existing ones.
 */
using System;

namespace GuardServerProvider.Class
{
    public class LicenseException : Exception
    {
        public LicenseCode Code { get; set; }
        /// <summary>
        /// This Message hides Exception.Message and is never passed to the base, so code that
        /// catches a plain Exception sees the base default text instead.
        /// </summary>
        public string Message { get; set; }
        public LicenseException()
        {
            Code = LicenseCode.OK;
        }
        public LicenseException(LicenseCode code)
        {
            Code = code;
        }
        public LicenseException(LicenseCode code, string message)
            : this(code)
        {
            Message = message;
        }
        public override string ToString()
        {
            // With no message, this falls back to the enum name, and for a value shared by
            // aliases, which name comes back is not fixed.
            return string.IsNullOrEmpty(Message) ? Code.ToString() : Message;
        }
    }
    public enum LicenseCode
    {
        UnknowException = -1,
        OK = 0,
        NotUseGuardServer = 1,
        GuardServerSyncWarning = 2,
        GuardServerSettingsAbnormalException = 11,
        LicenseFileException = 12,
        GuardServerLocalIPAbnormalException = 13,
        GuardServerConnectAbnormalException = 14,
        GuardServerSyncException = 15,
        LicenseException = 16,
        // The names 012 uses, on the values above that carry the same meaning.
        LicenseOK = OK,
        /// <summary>
        /// Aliases share values, so a switch or comparison cannot tell GuardServerOK from
        /// NotUseGuardServer.
        /// </summary>
        GuardServerOK = NotUseGuardServer,
        GuardServerNotConnectException = NotUseGuardServer,
        GuardServerCheckDayException = GuardServerSyncWarning,
        ConfigFileNotFoundFoundException = GuardServerSettingsAbnormalException,
        LicesesFileNotFoundException = LicenseFileException
    }
}
