/*
 * Windows service that hosts SRIntegratorService over WCF, opening and closing the endpoint only
 * on custom commands, not at start or stop. Command 255 opens a host at the ServiceAddress setting
 * if none is open. Command 128 closes the host only when no report or app is registered. A faulted
 * host is torn down and rebuilt at the same address.
 */
using System;
using System.Configuration;
using System.ServiceModel;
using System.ServiceProcess;
using System.ComponentModel;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using System.Configuration.Install;

namespace Bellatec.SR.SRIntegratorService
{
    /// <summary>
    /// Custom command codes; Windows passes only codes 128 to 255 to OnCustomCommand.
    /// </summary>
    enum CommandType
    {
        CreateHost = 255,
        DisposeHost = 128
    }

    public class SRService : ServiceBase
    {
        private ServiceHost host = null;
        private Uri uri = null;
        private SRIntegratorService srIntegratorService = null;
        private IContainer components;

        public SRService()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Starting the service opens no endpoint; clients can connect only after CreateHost is
        /// sent.
        /// </summary>
        protected override void OnStart(string[] args)
        {

        }

        /// <summary>
        /// The host is not closed here; only DisposeHost or a fault closes it.
        /// </summary>
        protected override void OnStop()
        {
        }

        protected override void OnShutdown()
        {
        }

        protected override void OnCustomCommand(int command)
        {

            try
            {
                base.OnCustomCommand(command);

                switch (command)
                {
                    case (int)CommandType.CreateHost:
                        if (host == null)
                        {
                            // A missing setting makes the Uri constructor throw; the catch below
                            // hands it to the policy and no host is created.
                            uri = new Uri(ConfigurationManager.AppSettings[Constants.ServiceAddress]);
                            host = new ServiceHost(typeof(SRIntegratorService), uri);
                            host.Faulted += new EventHandler(host_Faulted);
                            host.Open();
                        }
                        break;

                    case (int)CommandType.DisposeHost:
                        // A fresh instance serves only to read the static registries through
                        // CheckforHostDispose.
                        srIntegratorService = new SRIntegratorService();

                        bool bCall = srIntegratorService.CheckforHostDispose();

                        if (bCall)
                            ObjectDispose();
                        break;

                    default:
                        break;
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        private void host_Faulted(object sender, EventArgs e)
        {
            try
            {
                // The old host is dropped and a new one is opened with its own Faulted handler;
                // the static registries keep their contents across the rebuild.
                ObjectDispose();

                uri = new Uri(ConfigurationManager.AppSettings[Constants.ServiceAddress]);
                host = new ServiceHost(typeof(SRIntegratorService), uri);
                host.Faulted += new EventHandler(host_Faulted);
                host.Open();
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        private void ObjectDispose()
        {
            host.Abort();
            host.Close();
            host = null;
            uri = null;
            srIntegratorService = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.CanShutdown = true;
            this.ServiceName = "SRIntegratorService";
        }
    }
}
