/*
 * Runs a minimal fake SMTP server on loopback port 2525 on a background task while
 * `clsSendMail.SendMailMessage` sends one message from the test thread. The server answers every
 * command so the client keeps going, and keeps only what was sent after DATA. The test then checks
 * that text for the From, To, Cc and content-type headers. The listener must be started before the
 * send and stopped afterwards, even when an assertion fails.
 */
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using DraleLia;
using Xunit;

namespace DraleLia.Tests
{
    public class MailTests
    {
        /// <summary>Takes one message over SMTP on the port of App.config and returns what DATA carried.</summary>
        private static string ReceiveOne(TcpListener listener)
        {
            // Takes exactly one connection and blocks until the sender connects, so this must run
            // off the test thread.
            using (TcpClient c = listener.AcceptTcpClient())
            using (var r = new StreamReader(c.GetStream(), Encoding.ASCII))
            using (var w = new StreamWriter(c.GetStream(), Encoding.ASCII) { AutoFlush = true, NewLine = "\r\n" })
            {
                var data = new StringBuilder();
                // The client waits for a 220 greeting before it sends EHLO, so this must be
                // written first.
                w.WriteLine("220 test");
                string line;
                while ((line = r.ReadLine()) != null)
                {
                    // Commands are uppercased so lowercase verbs match. Everything except DATA and
                    // QUIT, such as EHLO, MAIL FROM or RCPT TO, gets a plain 250.
                    string cmd = line.ToUpperInvariant();
                    if (cmd.StartsWith("DATA"))
                    {
                        // 354 invites the body. The following lines, up to a lone ".", are
                        // collected with headers included and without removing dot-stuffing.
                        w.WriteLine("354 go on");
                        while ((line = r.ReadLine()) != ".") data.AppendLine(line);
                        w.WriteLine("250 queued");
                    }
                    else if (cmd.StartsWith("QUIT")) { w.WriteLine("221 bye"); break; }
                    else w.WriteLine("250 ok");
                }
                // Holds only the DATA content, or is empty if the client quit without sending any.
                return data.ToString();
            }
        }

        [Fact]
        public void SendMailMessageUsesTheConfiguredServerAndSender()
        {
            var listener = new TcpListener(IPAddress.Loopback, 2525);
            listener.Start();
            try
            {
                // `AcceptTcpClient` blocks, so the server runs on a pool task while the send uses
                // the test thread.
                Task<string> received = Task.Run(() => ReceiveOne(listener));
                // The asserted From address is not among these arguments, so it has to come from
                // the sender's own settings.
                clsSendMail.SendMailMessage("", "kunde@example.org", "", "copy@example.org", "Ihr Schlüssel", "<b>Key</b>");
                // Blocks until the server has handled QUIT. A server-side exception surfaces here
                // wrapped in an `AggregateException`.
                string mail = received.Result;
                Assert.Contains("From: webservice@lp-service.example", mail);
                Assert.Contains("To: kunde@example.org", mail);
                Assert.Contains("Cc: copy@example.org", mail);
                Assert.Contains("text/html", mail);
            }
            finally
            {
                // Frees port 2525 for later tests even when an assertion above threw.
                listener.Stop();
            }
        }
    }
}
