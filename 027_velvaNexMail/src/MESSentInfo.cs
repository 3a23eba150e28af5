/*
 * A plain data holder with no behaviour of its own. The list and dictionary members are get-only
 * and created empty with the object, so they are never null and callers add to them in place.
 * Success and Exception carry the outcome.
 */
using System;
using System.Collections.Generic;

namespace velvaNex.Mail
{
    /// <summary>
    /// What an asynchronous send reports to its callback: the settings and mail as sent, and the outcome.
    /// </summary>
    public class MESSentInfo
    {
        public string Host { get; set; }

        public int Port { get; set; }

        public int SecureSocketOptions { get; set; }

        public int SslProtocols { get; set; }

        public string Mail { get; set; }

        public string User { get; set; }

        public string Password { get; set; }

        public string Alias { get; set; }

        public Dictionary<string, string> AdditionMessage { get; } = new Dictionary<string, string>();

        public List<string> EmailAddress { get; } = new List<string>();

        public string EmailSubject { get; set; }

        public string EmailBody { get; set; }

        public List<string> Cc { get; } = new List<string>();

        public List<MESAttachment> Attachments { get; } = new List<MESAttachment>();

        public bool Success { get; set; }

        /// <summary>
        /// Nothing here ties Exception to Success, so a callback should read both.
        /// </summary>
        public Exception Exception { get; set; }
    }
}
