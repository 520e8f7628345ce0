/*
 * Installer that installutil picks up through RunInstaller(true); it registers the service as
 * SRIntegratorService, running as LocalSystem and starting automatically.
 */
using System.Collections.Generic;
using System.ServiceProcess;
using System.ComponentModel;
using System.Configuration.Install;

namespace Bellatec.SR.SRIntegratorService
{
    [RunInstaller(true)]
    public class ProjectInstaller : System.Configuration.Install.Installer
    {
        private IContainer components;
        private System.ServiceProcess.ServiceProcessInstaller SRIntegratorServiceProcessInstaller;
        private System.ServiceProcess.ServiceInstaller SRIntegratorServiceInstaller;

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
        /// The ServiceName set here must equal the one SRService sets, or the installed service and
        /// the running ServiceBase do not match.
        /// </summary>
        private void InitializeComponent()
        {
            this.SRIntegratorServiceProcessInstaller = new System.ServiceProcess.ServiceProcessInstaller();
            this.SRIntegratorServiceInstaller = new System.ServiceProcess.ServiceInstaller();
            this.SRIntegratorServiceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem;
            this.SRIntegratorServiceProcessInstaller.Password = null;
            this.SRIntegratorServiceProcessInstaller.Username = null;
            this.SRIntegratorServiceInstaller.Description = "Provides the service to STW applications to integrate with STW Service Report";
            this.SRIntegratorServiceInstaller.ServiceName = "SRIntegratorService";
            this.SRIntegratorServiceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic;
            this.Installers.AddRange(new System.Configuration.Install.Installer[] {
                                                                                      this.SRIntegratorServiceProcessInstaller,
                                                                                      this.SRIntegratorServiceInstaller});
        }
    }
}
