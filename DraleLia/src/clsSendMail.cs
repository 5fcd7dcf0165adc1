/*
 * Builds HTML mail and sends it through an SmtpClient, which takes its server settings from the
 * application configuration. A null or empty sender falls back to the "MailAbsender" app setting.
 * A second method sends a fixed plain-text test message.
 */
using System.Linq;
using System.Net.Mail;
using System.Web.Configuration;

namespace DraleLia
{
    public class clsSendMail
    {
        public static void SendMailMessage(string from, string recepient, string bcc, string cc, string subject, string body)
        {
            // sendmail
            string strAbsender = WebConfigurationManager.AppSettings["MailAbsender"];
            MailMessage message = new MailMessage();
            // A null or empty from uses the configured sender. If that setting is missing too, the
            // MailAddress constructor throws.
            if (string.IsNullOrEmpty(from)) message.From = new MailAddress(strAbsender);
            else  message.From = new MailAddress(from);

            message.To.Add(new MailAddress(recepient));

            // Bcc and cc each take a single address, and null or empty skips them.
            if ((bcc != null) && bcc != string.Empty){
                message.Bcc.Add(new MailAddress(bcc));
            }
            
            if (( cc != null) && cc != string.Empty){
                message.CC.Add(new MailAddress(cc));
            }

            message.Subject = subject;
            message.Body = body;
            message.IsBodyHtml = true;
            message.Priority = MailPriority.Normal;
            // Disposing the client closes its SMTP connection, and disposing the message releases
            // its resources after sending.
            using (SmtpClient client = new SmtpClient())
            using (message)
                client.Send(message);
        }

        public static void Send()
        {
            // The fixed addresses and text make this send independent of any caller input.
            MailMessage message = new MailMessage("sender@mailtest.example", "info@mailtest.example");
            message.Subject = "Hallo";
            message.Body = "Ich bin ein Test";
            message.IsBodyHtml = false;
            SmtpClient client = new SmtpClient();
            client.Send(message);
        }
    }
}
