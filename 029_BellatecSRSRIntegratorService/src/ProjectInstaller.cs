using System.Collections.Generic;
using System.ServiceProcess;
using System.ComponentModel;
using System.Configuration.Install;

namespace Bellatec.SR.SRIntegratorService
{
    /// <summary>
    /// RunInstaller(true) lets installutil find this installer. It registers the process to run
    /// under LocalSystem and start automatically.
    /// </summary>
    [RunInstaller(true)]
    public class ProjectInstaller : System.Configuration.Install.Installer
    {
        private IContainer components;
        private System.ServiceProcess.ServiceProcessInstaller SRIntegratorServiceInstaller;
        private System.ServiceProcess.ServiceInstaller SRIntegratorServcieInstaller1;

        public ProjectInstaller()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// LocalSystem takes no account credentials, so user name and password stay null.
        /// </summary>
        private void InitializeComponent()
        {
            this.SRIntegratorServiceInstaller = new System.ServiceProcess.ServiceProcessInstaller();
            this.SRIntegratorServcieInstaller1 = new System.ServiceProcess.ServiceInstaller();
            this.SRIntegratorServiceInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem;
            this.SRIntegratorServiceInstaller.Password = null;
            this.SRIntegratorServiceInstaller.Username = null;
            this.SRIntegratorServcieInstaller1.Description = "Provides the service to STW applications to integrate with STW Service Report";
            this.SRIntegratorServcieInstaller1.ServiceName = "SRIntegratorService";
            this.SRIntegratorServcieInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic;
            this.Installers.AddRange(new System.Configuration.Install.Installer[] {
                                                                                      this.SRIntegratorServiceInstaller,
                                                                                      this.SRIntegratorServcieInstaller1});
        }
    }
}
