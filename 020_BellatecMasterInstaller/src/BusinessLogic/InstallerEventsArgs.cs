/*
 * Event data for a single application installer: the ISTWAppInstaller instance, a message and a
 * TimeSpan holding its install time. The constructor sets all three, and each can be changed later
 * through its property.
 */
using System;
using Bellatec.MasterInstaller.BusinessLogic.Installers;

namespace Bellatec.MasterInstaller.BusinessLogic
{
    public class InstallerEventsArgs : System.EventArgs
    {
        private string message;
        private System.TimeSpan installTime;
        private ISTWAppInstaller app;

        public string Message
        {
            get { return message; }
            set { message = value; }
        }
        public System.TimeSpan InstallTime
        {
            get { return installTime; }
            set { installTime = value; }
        }

        public ISTWAppInstaller App
        {
            get { return app; }
            set { app = value; }
        }

        /// <summary>
        /// The arguments come in the order app, message, time span, which is not the order the
        /// fields are assigned in.
        /// </summary>
        public InstallerEventsArgs(ISTWAppInstaller targetApp, string installMessage, System.TimeSpan timeSpan)
        {
            app = targetApp;
            installTime = timeSpan;
            message = installMessage;
        }
    }
}
