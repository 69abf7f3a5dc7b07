/*
 * Runs a one-shot fake SMTP server on loopback port 2526, sends a message through
 * Notificaciones.SendEmail and checks the headers and the decoded body it received. The listener
 * starts before the send so the client's connection is not refused. Recibir runs on a background
 * task because AcceptTcpClient blocks and SendEmail is synchronous. The awaited result holds only
 * the text sent after DATA.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Xunit;

// 008 Notificaciones.SendEmail with this project's App.config (preambles, SMTP on 127.0.0.1:2526).
public class NotificacionesTests
{
    [Fact]
    public async Task SendEmailEntregaUnCorreoHtmlConLosPreambulos()
    {
        TcpListener listener = new TcpListener(IPAddress.Loopback, 2526);
        listener.Start();
        try
        {
            Task<string> recibido = Task.Run(() => Recibir(listener));
            new Notificaciones.Notificaciones { MailTo = "ana@agencia.cl", MailSubject = "Orden 123", MailBody = "Rechazada por el canal" }.SendEmail();
            string mail = await recibido;

            Assert.Contains("\r\nTo: ana@agencia.cl\r\n", mail);
            Assert.Contains("\r\nSubject: [JalviZo] Orden 123\r\n", mail);
            Assert.Contains("\r\nContent-Type: text/html; charset=utf-8\r\n", mail);
            // Headers end at the first blank line; FromBase64String skips the CRLF breaks left in
            // the body text.
            string body = mail.Substring(mail.IndexOf("\r\n\r\n") + 4);
            Assert.Equal("Aviso JalviZo:<br>Rechazada por el canal", Encoding.UTF8.GetString(Convert.FromBase64String(body)));
        }
        finally
        {
            // Stopping in finally frees port 2526 even when an assertion fails.
            listener.Stop();
        }
    }

    // One SMTP session: answers every command and returns the message text sent after DATA.
    static string Recibir(TcpListener listener)
    {
        using (TcpClient client = listener.AcceptTcpClient())
        {
            StreamReader reader = new StreamReader(client.GetStream());
            StreamWriter writer = new StreamWriter(client.GetStream()) { AutoFlush = true, NewLine = "\r\n" };
            StringBuilder data = new StringBuilder();
            writer.WriteLine("220 listo");
            // The session ends on QUIT or when the client closes the stream and ReadLine returns
            // null.
            for (string line = reader.ReadLine(); line != null && !line.StartsWith("QUIT"); line = reader.ReadLine())
            {
                if (line == "DATA")
                {
                    writer.WriteLine("354 adelante");
                    // A line holding only "." ends the message; that line is not kept.
                    for (line = reader.ReadLine(); line != "."; line = reader.ReadLine()) data.Append(line).Append("\r\n");
                }
                // One "250" answers each ordinary command and also the end of the DATA text.
                writer.WriteLine("250 ok");
            }
            writer.WriteLine("221 adios");
            return data.ToString();
        }
    }
}
