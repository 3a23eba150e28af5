/*
 * Sends email over SMTP with MailKit, using server, sender and security settings held on an
 * instance. CreateMessage turns recipients, an HTML body, attachments and Cc into a MimeMessage.
 * SendMail sends it and rethrows any error. SendMailAsync records the settings and the outcome in
 * a MESSentInfo built by CreateInfo, deletes attachment files from disk, then reports through a
 * SentCallback instead of throwing from the send. The static Send and SendAsync build a fresh
 * instance from their parameters, turn VB Collection arguments into string lists, and merge
 * attachments from three sources before calling the instance methods.
 */
#region using

using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Security.Authentication;

using MimeKit;
using MailKit;
using MailKit.Net.Smtp;
using MailKit.Security;

using Microsoft.VisualBasic;
#endregion

namespace velvaNex.Mail
{
    public class iMESMail
    {
        #region Attribute

        /// <summary>
        /// CreateInfo copies these entries into every MESSentInfo, so they reach the callback. The
        /// setter is private, so callers add entries rather than replace the dictionary.
        /// </summary>
        public Dictionary<string, string> AdditionMessage { get; private set; } = new Dictionary<string, string>();

        public Dictionary<string, object> TempObject { get; private set; } = new Dictionary<string, object>();

        /// <summary>
        /// When this is null, the first send fills it from the new SmtpClient's default. Later
        /// sends on the same instance then reuse that captured value.
        /// </summary>
        public SslProtocols? SslProtocols { get; set; } = null;

        /// <summary>
        /// Passed straight to Connect/ConnectAsync, so it must be set before sending.
        /// </summary>
        public string Host { get; set; } = null;

        public int Port { get; set; } = 25;

        /// <summary>
        /// Sender address. When it is null or empty, CreateMessage adds no From header.
        /// </summary>
        public string Mail { get; set; }

        public string User { get; set; }

        public string Password { get; set; }

        /// <summary>
        /// Display name for the sender. When it is empty, User is used instead.
        /// </summary>
        public string Alias { get; set; }

        /// <summary>
        /// Integer code that GetSecureSocketOptions maps to MailKit's enum. The default 1 means
        /// Auto, and any value outside 0–4 also falls back to Auto.
        /// </summary>
        public int SecureSocketOptions { get; set; } = 1;

        #endregion

        #region Constructor

        public iMESMail()
        {

        }

        /// <summary>
        /// Sets only the endpoint. Credentials and sender details are assigned through the
        /// properties before sending.
        /// </summary>
        public iMESMail(string host, int port)
            : this()
        {
            Host = host;
            Port = port;
        }

        #endregion

        /// <summary>
        /// The security option and message are built before a client exists, so an unparsable
        /// address throws before any connection is opened. Every failure propagates to the caller,
        /// and no attachment files are deleted on this path.
        /// </summary>
        public void SendMail(List<string> EmailAddress, string EmailSubject, string EmailBody = null,
            List<string> Cc = null, List<MESAttachment> Attachments = null)
        {
            SmtpClient sender = null;

            try
            {
                var sso = GetSecureSocketOptions(SecureSocketOptions);

                MimeMessage message = CreateMessage(EmailAddress, EmailSubject, EmailBody, Cc, Attachments);

                using (sender = new SmtpClient())
                {
                    // On the first call the property is null, so it takes the client's default and
                    // writes it straight back. From then on it has a value, so each later client
                    // on this instance is forced to the same protocols.
                    if (!SslProtocols.HasValue)
                        SslProtocols = sender.SslProtocols;

                    // Set before Connect, so the handshake uses these protocols.
                    if (SslProtocols.HasValue)
                        sender.SslProtocols = SslProtocols.Value;

                    // Connects using the mapped option, for example code 2 gives SslOnConnect, so
                    // TLS starts immediately on the port.
                    sender.Connect(Host, Port, sso);


                    // Note: only needed if the SMTP server requires authentication
                    if (!String.IsNullOrEmpty(User)
                        && !String.IsNullOrEmpty(Password) && User != "N/A")
                        sender.Authenticate(User, Password);

                    sender.Send(message);
                    // Passing true sends QUIT so the server closes the session cleanly before the
                    // client is disposed.
                    sender.Disconnect(true);
                }
            }
            catch (Exception ex)
            {
                // A bare throw keeps the original stack trace.
                throw;
            }
        }


        /// <summary>
        /// The info object is built before the try, so it holds the requested settings and
        /// recipients even when connecting fails. Errors from building, connecting, authenticating
        /// or sending are caught and stored in it rather than thrown.
        /// </summary>
        public async System.Threading.Tasks.Task SendMailAsync(SentCallback callback, List<string> EmailAddress, string EmailSubject, string EmailBody = null,
            List<string> Cc = null, List<MESAttachment> Attachments = null)
        {
            MESSentInfo info = CreateInfo(EmailAddress, EmailSubject, EmailBody, Cc, Attachments);

            try
            {
                var sso = GetSecureSocketOptions(SecureSocketOptions);

                MimeMessage message = CreateMessage(EmailAddress, EmailSubject, EmailBody, Cc, Attachments);
                
                using (var client = new SmtpClient())
                {
                    if (!SslProtocols.HasValue)
                        SslProtocols = client.SslProtocols;
					
					
                    if (SslProtocols.HasValue)
                        client.SslProtocols = SslProtocols.Value;

                    await client.ConnectAsync(Host, Port, sso);

                    // Records the protocol set the client holds after connecting, cast to int, so
                    // the callback can report it.
                    info.SslProtocols = (int)client.SslProtocols;

                    // Note: only needed if the SMTP server requires authentication
                    if (!String.IsNullOrEmpty(User)
                        && !String.IsNullOrEmpty(Password) && User != "N/A")
                        client.Authenticate(User, Password);

                    await client.SendAsync(message);
                    // Success is set as soon as the message is accepted. A later exception from
                    // DisconnectAsync still sends control to the catch, which resets it to false.
                    info.Success = true;

                    await client.DisconnectAsync(true);
                }
                
            }
            catch (Exception ex)
            {
                // Any exception inside the try ends here, so the callback always learns the
                // failure and its cause.
                info.Success = false;
                info.Exception = ex;
            }
            finally
            {
                // Runs on success and failure alike. Any attachment whose Path names an existing
                // file is deleted, whether or not its bytes came from Data.
                if (Attachments != null)
                {
                    foreach (var item in Attachments)
                    {
                        try
                        {
                            if (!String.IsNullOrEmpty(item.Path) && File.Exists(item.Path))
                                File.Delete(item.Path);
                        }
                        catch (Exception ex)
                        {
                            // A failed delete is ignored so the remaining files are still tried
                            // and the callback still runs.
                            ;
                        }
                    }
                }

                // Invoked exactly once, after cleanup. With a null callback the result is
                // discarded.
                callback?.Invoke(info);
            }
        }

        /// <summary>
        /// Builds From, To, Subject, an HTML body, attachments and Cc. MailboxAddress.Parse throws
        /// on a malformed address, and that exception is passed on to the caller.
        /// </summary>
        private MimeMessage CreateMessage(List<string> EmailAddress, string EmailSubject, string EmailBody = null,
            List<string> Cc = null, List<MESAttachment> Attachments = null)
        {
            try
            {
                MimeMessage message = new MimeMessage();

                // From
                if (!String.IsNullOrEmpty(this.Mail))
                {
                    // The display name is encoded as UTF-8. For example, with Alias empty and User
                    // "ops", the From header shows "ops" with the Mail address.
                    message.From.Add(new MailboxAddress(System.Text.Encoding.UTF8, System.String.IsNullOrEmpty(Alias) ? User : Alias, this.Mail));
                }

                // To
                if (EmailAddress != null)
                {
                    foreach (var item in EmailAddress)
                        message.To.Add(MailboxAddress.Parse(item));
                }

                // Subject
                message.Subject = EmailSubject;

                // Body
                var builder = new BodyBuilder();

                // An empty or null body leaves the builder without HTML, so the message may carry
                // only attachments.
                if (!String.IsNullOrEmpty(EmailBody))
                    builder.HtmlBody = EmailBody;

                // Attachment
                if (Attachments != null)
                {
                    foreach (var item in Attachments)
                    {
                        // In-memory Data takes priority over Path. An item with neither usable
                        // Data nor an existing file is skipped without error.
                        if (item.Data != null)
                            builder.Attachments.Add(item.FileName, item.Data);
                        else if (File.Exists(item.Path))
                            builder.Attachments.Add(item.FileName, File.ReadAllBytes(item.Path));
                        else
                            continue;
                    }
                }

                // The builder produces a multipart body when attachments were added.
                message.Body = builder.ToMessageBody();


                if (Cc != null)
                {
                    foreach (var item in Cc)
                    {
                        message.Cc.Add(MailboxAddress.Parse(item));
                    }
                }

                return message;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Snapshots the send settings, including Password, and copies of the recipient lists into
        /// a new MESSentInfo. The attachment list receives the same MESAttachment objects, not
        /// copies.
        /// </summary>
        private MESSentInfo CreateInfo(List<string> EmailAddress, string EmailSubject, string EmailBody = null,
            List<string> Cc = null, List<MESAttachment> Attachments = null)
        {
            try
            {
                MESSentInfo info = new MESSentInfo();

                info.Host = Host;

                info.Port = Port;

                info.SecureSocketOptions = SecureSocketOptions;

                info.Mail = this.Mail;

                info.User = User;

                info.Password = Password;

                info.Alias = Alias;

                if (AdditionMessage != null)
                {
                    foreach (var key in AdditionMessage.Keys)
                        info.AdditionMessage[key] = AdditionMessage[key];
                }

                if (EmailAddress != null)
                {
                    foreach (var item in EmailAddress)
                    {
                        info.EmailAddress.Add(item);
                    }
                }

                info.EmailSubject = EmailSubject;

                info.EmailBody = EmailBody;

                if (Cc != null)
                {
                    foreach (var item in Cc)
                    {
                        info.Cc.Add(item);
                    }
                }

                if (Attachments != null)
                {
                    foreach (var item in Attachments)
                    {
                        info.Attachments.Add(item);
                    }
                }

                return info;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Maps 0 to None, 1 to Auto, 2 to SslOnConnect, 3 to StartTls and 4 to
        /// StartTlsWhenAvailable. Any other value, for example 7, keeps the initial Auto.
        /// </summary>
        private SecureSocketOptions GetSecureSocketOptions(int val)
        {
            SecureSocketOptions sso = MailKit.Security.SecureSocketOptions.Auto;

            switch (val)
            {
                case 0:
                    sso = MailKit.Security.SecureSocketOptions.None;
                    break;
                case 1:
                    sso = MailKit.Security.SecureSocketOptions.Auto;
                    break;
                case 2:
                    sso = MailKit.Security.SecureSocketOptions.SslOnConnect;
                    break;
                case 3:
                    sso = MailKit.Security.SecureSocketOptions.StartTls;
                    break;
                case 4:
                    sso = MailKit.Security.SecureSocketOptions.StartTlsWhenAvailable;

                    break;
            }

            return sso;
        }


        /// <summary>
        /// Each call creates a new instance, so SslProtocols starts null and takes the client
        /// default. EmailAddress is enumerated without a null check, so it must be supplied.
        /// </summary>
        public static void Send(string host, int port, string mail, string alias, string user, string password,
            int secureSocketOptions, string EmailSubject, string EmailBody, Collection EmailAddress,
            Collection EmailCCAddress = null, Collection colAttachFile = null, string strUploadPath = null,
            string AttachFileName = null, byte[] AttachFileContent = null, List<MESAttachment> dtAttach = null)
        {
            iMESMail mailserver = null;
            List<String> lstTo = new List<string>();
            List<String> lstCc = new List<string>();
            List<MESAttachment> lstAttach = new List<MESAttachment>();

            try
            {
                mailserver = new iMESMail(host, port);
                mailserver.Mail = mail;
                mailserver.Alias = alias;
                mailserver.User = user;
                mailserver.Password = password;
                mailserver.SecureSocketOptions = secureSocketOptions;

                // Collection items are converted with ToString, so non-string entries become their
                // text form.
                foreach (var item in EmailAddress)
                    lstTo.Add(item.ToString());

                if (EmailCCAddress != null)
                {
                    foreach (var item in EmailCCAddress)
                        lstCc.Add(item.ToString());
                }


                // Uploaded files are added only when both the names and the folder are given. For
                // example, "a.pdf" with folder "up" becomes the path "up/a.pdf" on Unix. These are
                // read from disk when the message is built.
                if (colAttachFile != null && strUploadPath != null)
                {
                    foreach (var item in colAttachFile)
                        lstAttach.Add(new MESAttachment(item.ToString(), Path.Combine(strUploadPath, item.ToString())));
                }

                // A single in-memory attachment needs both a name and content, and is added after
                // the uploaded files.
                if (AttachFileContent != null && AttachFileName != null)
                    lstAttach.Add(new MESAttachment(AttachFileName, AttachFileContent));

                if (dtAttach != null)
                {
                    foreach (var item in dtAttach)
                        lstAttach.Add(item);
                }

                // The synchronous path leaves every file on disk. Exceptions come back through the
                // rethrow below.
                mailserver.SendMail(lstTo, EmailSubject, EmailBody, lstCc, lstAttach);
            }
            catch (Exception ex)
            {
                throw;
            }
        }


        /// <summary>
        /// This mirrors Send, but reports through the callback and copies AdditionMessage into the
        /// instance so CreateInfo passes it along. Because SendMailAsync deletes attachment paths
        /// afterwards, the caller's own files are handled differently below.
        /// </summary>
        public static async System.Threading.Tasks.Task SendAsync(SentCallback callback, Dictionary<string, string> AdditionMessage, string host, int port, string mail, string alias, string user, string password,
            int secureSocketOptions, string EmailSubject, string EmailBody, Collection EmailAddress,
            Collection EmailCCAddress = null, Collection colAttachFile = null, string strUploadPath = null,
            string AttachFileName = null, byte[] AttachFileContent = null, List<MESAttachment> dtAttach = null)
        {
            List<String> lstTo = new List<string>();
            List<String> lstCc = new List<string>();
            List<MESAttachment> lstAttach = new List<MESAttachment>();

            try
            {
                iMESMail mailserver = new iMESMail(host, port);
                mailserver.Mail = mail;
                mailserver.Alias = alias;
                mailserver.User = user;
                mailserver.Password = password;
                mailserver.SecureSocketOptions = secureSocketOptions;

                foreach (var item in EmailAddress)
                    lstTo.Add(item.ToString());

                if (EmailCCAddress != null)
                {
                    foreach (var item in EmailCCAddress)
                        lstCc.Add(item.ToString());
                }


                if (colAttachFile != null && strUploadPath != null)
                {
                    foreach (var item in colAttachFile)
                        lstAttach.Add(new MESAttachment(item.ToString(), Path.Combine(strUploadPath, item.ToString())));
                }

                if (AttachFileContent != null && AttachFileName != null)
                    lstAttach.Add(new MESAttachment(AttachFileName, AttachFileContent));

                // The caller's own files go as copies in memory, so the cleanup after sending
                // deletes only the uploaded files.
                if (dtAttach != null)
                {
                    foreach (var item in dtAttach)
                        lstAttach.Add(item.Data == null && File.Exists(item.Path) ? new MESAttachment(item.FileName, File.ReadAllBytes(item.Path)) : item);
                }

                // Existing keys on the fresh instance are overwritten; since the instance is new,
                // it holds just these entries.
                if (AdditionMessage != null)
                {
                    foreach (var item in AdditionMessage.Keys)
                        mailserver.AdditionMessage[item] = AdditionMessage[item];
                }

                // Failures during sending reach the callback instead of this catch. Only errors
                // while preparing the lists, such as a null EmailAddress, are rethrown here.
                await mailserver.SendMailAsync(callback, lstTo, EmailSubject, EmailBody, lstCc, lstAttach);
                
            }
            catch (Exception ex)
            {
                throw;
            }
        }

    }

    public enum MailProtocol
    {
        SMTP,
        IMAP,
        POP3
    }

    /// <summary>
    /// Receives the MESSentInfo once per SendMailAsync call, after attachment cleanup has run.
    /// </summary>
    public delegate void SentCallback(MESSentInfo info);
}
