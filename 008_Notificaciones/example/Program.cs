namespace NotificacionesExample
{
    /// <summary>
    /// Sends one escalation mail: NotificacionesExample.exe to subject body
    /// </summary>
    public static class Program
    {
        public static void Main(string[] args)
        {
            Notificaciones.Notificaciones mail = new Notificaciones.Notificaciones();
            mail.MailTo = args[0];
            mail.MailSubject = args[1];
            mail.MailBody = args[2];
            mail.SendEmail();
        }
    }
}
