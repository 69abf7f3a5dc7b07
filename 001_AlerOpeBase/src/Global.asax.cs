/*
 * Holds the application and session event handlers that ASP.NET binds by method name. Every
 * handler is empty, so startup, shutdown, sessions, authentication and errors all fall back to the
 * default pipeline behaviour.
 */
namespace AlerOpeBase
{
    using System;

    public class Global_asax : System.Web.HttpApplication
    {
        public Global_asax()
        {
        }

        public void Application_AuthenticateRequest(object sender, EventArgs e)
        {
        }

        public void Application_BeginRequest(object sender, EventArgs e)
        {
        }

        public void Application_End(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Because this handler is empty, unhandled exceptions get ASP.NET's standard error
        /// response.
        /// </summary>
        public void Application_Error(object sender, EventArgs e)
        {
        }

        public void Application_Start(object sender, EventArgs e)
        {
        }

        public void Session_End(object sender, EventArgs e)
        {
        }

        public void Session_Start(object sender, EventArgs e)
        {
        }
    }
}
