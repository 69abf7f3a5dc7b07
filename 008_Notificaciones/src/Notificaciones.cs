/*
 * Builds and sends an HTML email whose subject and body are the configured prefixes followed by
 * the values set on this object. Callers set MailTo, MailSubject and MailBody, then call
 * SendEmail.
 */
using System;
using System.Net.Mail;
using System.Configuration;

namespace Notificaciones
{
    /// <summary>
    /// Clase responsable de hacer escalamientos vía mail
    /// </summary>
    public class Notificaciones
    {
        #region Propiedades

        private string mailTo;
        private string mailSubject;
        private string mailBody;

        public string MailTo
        {
            get { return mailTo; }
            set { mailTo = value; }
        }

        public string MailSubject
        {
            get { return mailSubject; }
            set { mailSubject = value; }
        }

        public string MailBody
        {
            get { return mailBody; }
            set { mailBody = value; }
        }

        #endregion

        #region Métodos

        public void SendEmail()
        {
            MailMessage message = new MailMessage(); 

            // MailTo must be set first; it may hold several addresses separated by commas.
            message.To.Add(mailTo.ToString());
            // The configured "mail.subject" prefix goes before the caller's subject, and both keys
            // must exist in appSettings.
            message.Subject = ConfigurationManager.AppSettings["mail.subject"].ToString() + mailSubject.ToString();
            // "<br>" separates the two parts because IsBodyHtml is set.
            message.Body = ConfigurationManager.AppSettings["mail.body"].ToString() + "<br>" + mailBody.ToString();
            message.BodyEncoding = System.Text.Encoding.UTF8;
            message.IsBodyHtml = true;
            message.Priority = MailPriority.Normal;
            message.SubjectEncoding = System.Text.Encoding.UTF8;

            try
            {
                try
                {
                    // The parameterless SmtpClient takes its host and credentials from the
                    // application configuration.
                    using (SmtpClient smtp = new SmtpClient())
                        smtp.Send(message);
                }
                catch (Exception error)
                {
                    // Callers receive a plain Exception that carries only the original message.
                    throw new Exception(error.Message);
                }
            }
            finally
            {
                // Runs whether or not sending failed, so the message is always disposed.
                message.Dispose();
            }
        }
        #endregion
    }

}
