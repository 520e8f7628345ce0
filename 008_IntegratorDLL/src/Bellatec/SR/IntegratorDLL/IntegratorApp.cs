/*
 * Wraps a duplex WCF client for the ISRIntegratorApp contract in a locked singleton that also
 * controls the local Windows service SRIntegratorService. The constructor starts that service if
 * needed. Connect sends custom command 255 and builds a client whose callbacks land on this
 * object. The enter, report-list and attachment calls connect first when no client exists. Server
 * callbacks and the asynchronous report list become two .NET events. DisConnect aborts the client,
 * sends command 128 and drops every subscriber, so the next enter, list or attachment call
 * reconnects but callers must subscribe again.
 */
using System;
using Bellatec.SR.ServiceReportDataStructures;
using System.ServiceModel;
using System.ServiceProcess;
using System.Threading;

namespace Bellatec.SR.IntegratorDLL
{
    #region Proxy Event Args
    /// <summary>
    /// Raised only with a non-null list, since HandleEndGetServiceReports disconnects instead of
    /// raising it for null.
    /// </summary>
    public class IntegratorAppEventArgs : EventArgs
    {
        public ServiceReport[] list;
    }
    /// <summary>
    /// Which fields are filled depends on integratorcallbackType: the three report callbacks set
    /// serviceReport and leave returnMessage false, while SendAttachmentAck sets only returnMessage
    /// and leaves serviceReport null.
    /// </summary>
    public class IntegratorAppCallBackEventArgs : EventArgs
    {
        public IntegratorAppCallBackType integratorcallbackType;
        public ServiceReport serviceReport;
        public bool returnMessage;
    }
    #endregion

    #region Proxy
    public sealed class IntegratorAppProxy : ISRIntegratorAppCallback
    {
        #region Delegate Definitions
        public delegate void IntegratorAppEventHandler(object sender, IntegratorAppEventArgs e);
        public delegate void IntegratorAppCallBackEventHandler(object sender, IntegratorAppCallBackEventArgs e);
        #endregion

        #region Private data members
        private const string SRIntegratorServiceCons = "SRIntegratorService";
        private static IntegratorAppProxy integratorAppProxysingleton = null;
        private static readonly object integratorAppProxySingletonLock = new object();
        /// <summary>
        /// Null until Connect and again after AbortProxy; the public calls test it to decide
        /// whether to connect first.
        /// </summary>
        private SRIntegratorAppClient srintegratorAppClient;
        private ServiceController serviceController;
        #endregion

        #region Event handler Definition
        public event IntegratorAppEventHandler IntegratorProxyEvent;
        public event IntegratorAppCallBackEventHandler IntegratorProxyCallBackEvent;

        #endregion

        #region Constructor
        public IntegratorAppProxy()
        {
            serviceController = new ServiceController(SRIntegratorServiceCons);
            ServiceControllerStatus status = serviceController.Status;
            // Stopped starts the service and waits, StartPending only waits, and any other status
            // such as Running or Paused is left as is. WaitForStatus throws
            // System.ServiceProcess.TimeoutException if the service is not running within 30
            // seconds, so construction fails instead.
            if (status == ServiceControllerStatus.Stopped || status == ServiceControllerStatus.StartPending)
            {
                if (status == ServiceControllerStatus.Stopped)
                {
                    serviceController.Start();
                }
                // Start returns before the service is running, so this waits for it to run before
                // any command is sent.
                serviceController.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30));
            }
        }
        #endregion

        #region Private functions
        /// <summary>
        /// Sends custom control code 255 to the service through the Service Control Manager, before
        /// each new client is built.
        /// </summary>
        private void CreateHost()
        {
            serviceController.ExecuteCommand(255);
        }
        private void OnEndGetServiceReports(IAsyncResult iar)
        {
            try
            {
                ServiceReport[] ret = srintegratorAppClient.EndGetServiceReports(iar);
                HandleEndGetServiceReports(ret);
            }
            catch (Exception ex)
            {
                // This runs on the WCF async callback thread, where a rethrow would end the
                // process; a failed call is handled as a failed session.
                HandleEndGetServiceReports(null);
            }
        }
        private void HandleEndGetServiceReports(ServiceReport[] list)
        {
            // A null list ends the session: DisConnect aborts the client and clears both events,
            // so no IntegratorProxyEvent is raised and subscribers are gone afterwards.
            if (list == null)
            {
                DisConnect();
                return;
            }
            IntegratorAppEventArgs e = new IntegratorAppEventArgs();
            e.list = list;
            OnIntegratorProxyEvent(e);
        }
        /// <summary>
        /// Duplex callback that reaches this object through the InstanceContext built in Connect;
        /// like the three below, it only repackages its arguments and raises
        /// IntegratorProxyCallBackEvent.
        /// </summary>
        public void ServiceReportJoined(ServiceReport serviceReport)
        {
            IntegratorAppCallBackEventArgs e = new IntegratorAppCallBackEventArgs();
            e.integratorcallbackType = IntegratorAppCallBackType.ServiceReportJoined;
            e.serviceReport = serviceReport;
            OnIntegratorProxyCallBackEvent(e);

        }
        public void ServiceReportLeft(ServiceReport serviceReport)
        {
            IntegratorAppCallBackEventArgs e = new IntegratorAppCallBackEventArgs();
            e.integratorcallbackType = IntegratorAppCallBackType.ServiceReportLeft;
            e.serviceReport = serviceReport;
            OnIntegratorProxyCallBackEvent(e);


        }
        public void ServiceReportUpdated(ServiceReport serviceReport)
        {
            IntegratorAppCallBackEventArgs e = new IntegratorAppCallBackEventArgs();
            e.integratorcallbackType = IntegratorAppCallBackType.ServiceReportUpdated;
            e.serviceReport = serviceReport;
            OnIntegratorProxyCallBackEvent(e);


        }

        public void SendAttachmentAck(bool returnMessage)
        {
            IntegratorAppCallBackEventArgs e = new IntegratorAppCallBackEventArgs();
            e.integratorcallbackType = IntegratorAppCallBackType.SendAttachmentAck;
            e.returnMessage = returnMessage;
            OnIntegratorProxyCallBackEvent(e);
        }
        #endregion

        #region Public Functions
        /// <summary>
        /// The constructor, which may wait up to 30 seconds for the service, runs inside the lock,
        /// so concurrent first callers block until one instance exists and all get it.
        /// </summary>
        public static IntegratorAppProxy GetInstance()
        {
            lock (integratorAppProxySingletonLock)
            {
                if (integratorAppProxysingleton == null)
                {
                    integratorAppProxysingleton = new IntegratorAppProxy();
                }
                return integratorAppProxysingleton;
            }
        }
        public void Connect()
        {
            // Connect does not check for an existing client; each caller shown invokes it only
            // when srintegratorAppClient is null.
            CreateHost();
            InstanceContext ic = new InstanceContext(this);
            srintegratorAppClient = new SRIntegratorAppClient(ic);
        }
        public void IntegratorAppEnter(string integratorAppId)
        {
            if (srintegratorAppClient != null)
            {
                srintegratorAppClient.IntegratorAppEnter(integratorAppId);
            }
            else
            {
                Connect();
                srintegratorAppClient.IntegratorAppEnter(integratorAppId);
            }
        }
        /// <summary>
        /// Any exception, including timeouts and communication faults, is swallowed and the client
        /// field is left as it was, so exiting never throws to the caller.
        /// </summary>
        public void IntegratorAppExit(string integratorAppId)
        {
            try
            {
                if (srintegratorAppClient != null)
                {
                    srintegratorAppClient.IntegratorAppExit(integratorAppId);
                }
            }
            catch (System.TimeoutException)
            {
            }
            catch (CommunicationException)
            {
            }
            catch (Exception)
            {
            }
        }
        public void GetServiceReports()
        {
            if (srintegratorAppClient != null)
            {
                // Returns at once; the list arrives later in OnEndGetServiceReports and reaches
                // subscribers as IntegratorProxyEvent.
                srintegratorAppClient.BeginGetServiceReports(OnEndGetServiceReports, null);
            }
            else
            {
                Connect();
                srintegratorAppClient.BeginGetServiceReports(OnEndGetServiceReports, null);
            }
        }
        public void SendAttachment(string ServiceReportID, string location)
        {
            if (srintegratorAppClient != null)
            {
                srintegratorAppClient.SendAttachment(ServiceReportID, location);

            }
            else
            {
                Connect();
                srintegratorAppClient.SendAttachment(ServiceReportID, location);
            }
        }
        public void OnIntegratorProxyCallBackEvent(IntegratorAppCallBackEventArgs e)
        {
            // Copying the delegate first means a concurrent unsubscribe, or Dispose setting the
            // event to null, between the check and the call cannot cause a null invocation.
            IntegratorAppCallBackEventHandler integratorProxyCallBackEvent = IntegratorProxyCallBackEvent;
            if (integratorProxyCallBackEvent != null)
            {
                integratorProxyCallBackEvent(this, e);
            }
        }
        public void OnIntegratorProxyEvent(IntegratorAppEventArgs e)
        {
            IntegratorAppEventHandler integratorProxyEvent = IntegratorProxyEvent;
            if (integratorProxyEvent != null)
            {
                integratorProxyEvent(this, e);
            }
        }
        public void DisConnect()
        {
            // A duplex session client's Close() blocks for the whole close timeout on Mono, so the
            // proxy is aborted at once; AbortProxy handles the null case.
            AbortProxy();
        }
        private void AbortProxy()
        {
            // Only a live client triggers Abort and Dispose, so a second DisConnect in a row sends
            // no second 128.
            if (srintegratorAppClient != null)
            {

                // Abort leaves the channel closed; a Close after it hangs on Mono.
                srintegratorAppClient.Abort();
                srintegratorAppClient = null;
                // Dispose keeps serviceController, so a later Connect on this singleton reopens
                // the host and a new client.
                Dispose();
            }
        }

        private void Dispose()
        {
            // Sends 128 to the service; this is the counterpart of the 255 sent in CreateHost.
            serviceController.ExecuteCommand(128);
            srintegratorAppClient = null;
            // Clearing both events detaches every subscriber, including those of the next session
            // unless they subscribe again.
            IntegratorProxyEvent = null;
            IntegratorProxyCallBackEvent = null;
        }
        #endregion
    }
    #endregion

    #region Public Enumerations
    public enum IntegratorAppCallBackType
    {
        ServiceReportJoined,
        ServiceReportLeft,
        ServiceReportUpdated,
        SendAttachmentAck
    }

    #endregion
}
