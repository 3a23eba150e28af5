/*
 * Carries the outcome of a check: a status code, a message and a sync date, all writable only
 * inside this assembly.
 */
using System;

namespace GuardServerProvider.Class
{
    public class GuardServerInfo
    {
        private LicenseCode _Status;

        public LicenseCode Status
        {
            get
            {
                return _Status;
            }
            internal set
            {
                // Message takes the status name only while it is empty, so a message assigned
                // before Status is kept.
                if (string.IsNullOrEmpty(Message))
                    Message = value.ToString();
                _Status = value;
            }
        }
        public string Message { get; internal set; }
        public DateTime LastSysncDate { get; internal set; }
    }
}
