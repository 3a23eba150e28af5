/*
 * Builds and sends one email through System.Net.Mail from settings held in properties. The
 * constructor sets the defaults: no SSL, a synchronous send, and UTF-8 for subject and body. The
 * caller then fills in recipients, sender, server and content, and SendMail copies them onto a new
 * MailMessage and SmtpClient. Port, credentials and SSL are applied only when they are set.
 */
using System;
using System.Text;
using System.Net.Mail;

namespace velvaNex.Base.ProjectBase.Mail
{
    public class MailWork
    {
        #region Field

        #endregion

        #region Constructor
        /// <summary>
        /// These defaults apply until the caller overrides them before SendMail.
        /// </summary>
        public MailWork()
        {
            EnableSsl = false;
            UseAsync = false;

            SubjectEncoding = Encoding.UTF8;
            BodyEncoding = Encoding.UTF8;
        }
        #endregion

        #region Property
        public string[] MailTo
        {
            set;
            get;
        }
        public string[] MailCc
        {
            set;
            get;
        }
        public string MailFrom
        {
            set;
            get;
        }
        public string Subject
        {
            get;
            set;
        }
        public string Message
        {
            get;
            set;
        }
        public string SmtpServer
        {
            get;
            set;
        }
        public Encoding SubjectEncoding
        {
            get;
            set;
        }
        public Encoding BodyEncoding
        {
            get;
            set;
        }
        public bool IsBodyHtml
        {

            get;
            set;
        }
        public string LoginUser
        {
            set;
            get;
        }
        public string LoginPwd
        {
            set;
            get;
        }
        public bool EnableSsl
        {
            get;
            set;
        }
        public bool UseAsync
        {
            get;
            set;
        }
        /// <summary>
        /// When null, the SmtpClient keeps its own default port.
        /// </summary>
        public Nullable<int> SmtpPort
        {
            get;
            set;
        }
        #endregion

        #region Method
        /// <summary>
        /// 发送Mail
        /// </summary>
        public void SendMail()
        {
            SmtpClient client = new SmtpClient();
            MailMessage mail = new MailMessage();

            try
            {
                //设置收件人邮箱
                foreach (string str in MailTo)
                {
                    // MailTo must be non-null. MailAddressCollection.Add accepts a string that
                    // holds several comma-separated addresses, and an address it cannot parse
                    // throws before anything is sent.
                    mail.To.Add(str);
                }
                //添加抄送邮箱
                if (MailCc != null && MailCc.GetLength(0) > 0)
                {
                    // CC is optional. A null or empty array adds no CC addresses.
                    foreach (string str in MailCc)
                    {
                        mail.CC.Add(str);
                    }

                }
                //设置发件人邮箱
                mail.From = new System.Net.Mail.MailAddress(MailFrom);

                //设置smtp服务器
                client.Host = SmtpServer;

                //设置邮件编码
                mail.SubjectEncoding = SubjectEncoding;
                mail.BodyEncoding = BodyEncoding;

                //是否启用html格式发送
                mail.IsBodyHtml = IsBodyHtml;

                //设置邮件标题和内容
                mail.Subject = Subject;
                mail.Body = Message;

                // The port is set only when SmtpPort has a value.
                if (SmtpPort != null)
                    client.Port = (int)SmtpPort;

                //设置邮箱登录用户，密码
                if (!string.IsNullOrEmpty(LoginUser) && !string.IsNullOrEmpty(LoginPwd))
                {
                    // Both user and password must be non-empty. Otherwise the client keeps its
                    // default credential settings.
                    client.UseDefaultCredentials = false;
                    client.Credentials = new System.Net.NetworkCredential(LoginUser, LoginPwd);
                }

                //设置启用ssl加密传输
                if (EnableSsl)
                    client.EnableSsl = true;

                // SendAsync returns at once and reports completion through the SmtpClient
                // SendCompleted event, passing "S_Mail" as the user state.
                if (!UseAsync)
                    client.Send(mail);
                else
                {
                    object userState = "S_Mail";
                    client.SendAsync(mail, userState);
                }
            }
            finally
            {
                client = null;
                // The finally block runs whether or not sending throws. It has no catch, so
                // exceptions still reach the caller.
                mail.Attachments.Dispose();
                mail = null;
            }
        } 
        #endregion
    }
}
