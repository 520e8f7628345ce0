/*
 * Wraps a duplex WCF client for the ISRIntegratorService contract in a locked singleton that also
 * controls the local Windows service SRIntegratorService. The constructor starts the service if
 * needed. Join and Update connect first when no client exists: they send command 255, build a
 * client whose callbacks land on this object, and then complete asynchronously. A false result
 * from either call, or Leave, ends the session: it sends Leave, then command 128, and aborts the
 * client. Exceptions on completion are raised as ServiceError events. Incoming attachments are
 * acknowledged to the service and raised as AttachmentReceived.
 */
using System;
using System.Threading;
using System.ServiceModel;
using Bellatec.SR.ServiceReportDataStructures;
using System.ServiceProcess;




namespace Bellatec.SR.IntegratorDLL
{
    #region Proxy Event Args
    /// <summary>
    /// AttachmentReceived fills location and ServiceError fills exception; the other fields stay at
    /// their defaults for that type.
    /// </summary>
    public class ServiceReportCallBackEventArgs : EventArgs
    {
        public ServiceReportCallBackType SRcallbackType;
        public ServiceReport serviceRpt;
        public string location;
        public Exception exception;
    }
    #endregion

    #region Proxy
    public sealed class ServiceReportProxy : ISRIntegratorServiceCallback
    {
        #region Delegate Definitions
        public delegate void ServiceReportCallBackEventHandler(object sender, ServiceReportCallBackEventArgs e);
        #endregion

        #region Private data members
        private const string Success = "Success";
        private const string SRIntegratorServiceCons = "SRIntegratorService";
        private static ServiceReportProxy srproxySingleton = null;
        private static readonly object srproxySingletonLock = new object();
        private SRIntegratorServiceClient srIntegratorServiceClient;
        public ServiceController serviceController;
        private string Location;
        #endregion

        #region Event handler Definition
        public event ServiceReportCallBackEventHandler SRProxyCallBackEvent;
        #endregion

        #region Constructor
        public ServiceReportProxy()
        {

            serviceController = new ServiceController(SRIntegratorServiceCons);
            ServiceControllerStatus status = serviceController.Status;
            // Stopped starts and waits, StartPending only waits, and other statuses are left
            // alone; WaitForStatus throws a TimeoutException if Running is not reached within 30
            // seconds.
            if (status == ServiceControllerStatus.Stopped || status == ServiceControllerStatus.StartPending)
            {
                if (status == ServiceControllerStatus.Stopped)
                {
                    serviceController.Start();
                }
                // Start returns before the service is running, so this waits for it to run before
                // CreateHost sends command 255.
                serviceController.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30));
            }
        }
        #endregion

        #region Private functions
        /// <summary>
        /// The acknowledgement goes to the service first; if that call throws, no
        /// AttachmentReceived event is raised.
        /// </summary>
        public void ReceiveAttachment(string location)
        {
            srIntegratorServiceClient.AttachmentReceived();
            ServiceReportCallBackEventArgs e = new ServiceReportCallBackEventArgs();
            e.SRcallbackType = ServiceReportCallBackType.AttachmentReceived;
            e.location = location;
            OnProxyCallBackEvent(e);
        }
        /// <summary>
        /// Answers the service's ping with ServiceReportResponse on the same client; subscribers
        /// are not told.
        /// </summary>
        public void PingServiceReport()
        {
            srIntegratorServiceClient.ServiceReportResponse();
        }
        #endregion

        #region Public Methods
        public static ServiceReportProxy GetInstance()
        {
            lock (srproxySingletonLock)
            {
                if (srproxySingleton == null)
                {
                    srproxySingleton = new ServiceReportProxy();
                }
                return srproxySingleton;
            }
        }
        public void Connect()
        {
            CreateHost();

            // Callbacks on this session reach ReceiveAttachment and PingServiceReport on this
            // object.
            InstanceContext ic = new InstanceContext(this);
            srIntegratorServiceClient = new SRIntegratorServiceClient(ic);
        }
        public void Join(ServiceReport sr)
        {
            if (srIntegratorServiceClient != null)
            {
                // The result arrives in OnEndJoin; a false result disconnects, and an exception is
                // reported as ServiceError.
                srIntegratorServiceClient.BeginJoin(sr, OnEndJoin, null);
            }
            else
            {
                Connect();
                srIntegratorServiceClient.BeginJoin(sr, OnEndJoin, null);
            }

        }
        public void Update(ServiceReport sr)
        {
            if (srIntegratorServiceClient != null)
            {
                srIntegratorServiceClient.BeginUpdate(sr, OnEndUpdate, null);
            }
            else
            {
                Connect();
                srIntegratorServiceClient.BeginUpdate(sr, OnEndUpdate, null);
            }

        }
        public void Leave()
        {
            Disconnect();
        }
        public void Disconnect()
        {
            // A null client or a failing Leave throws into the empty catch, and finally still runs
            // AbortProxy.
            try
            {
                srIntegratorServiceClient.Leave();
            }
            catch
            {
            }
            finally
            {
                AbortProxy();
            }
        }
        private void CreateHost()
        {
            serviceController.ExecuteCommand(255);

        }
        private void AbortProxy()
        {
            // Command 128 and Abort happen only for a live client, so calling Disconnect twice
            // sends 128 once; unlike the app proxy, subscribers stay attached.
            if (srIntegratorServiceClient != null)
            {
                serviceController.ExecuteCommand(128);
                // A Close after Abort hangs on Mono.
                srIntegratorServiceClient.Abort();
                srIntegratorServiceClient = null;
            }
        }
        /// <summary>
        /// A true result leaves the session open, and false goes to HandleEndJoin and disconnects.
        /// Any exception, including one from a null client, is raised as ServiceError instead of
        /// escaping the callback thread.
        /// </summary>
        private void OnEndJoin(IAsyncResult iar)
        {
            try
            {
                bool ret = srIntegratorServiceClient.EndJoin(iar);
                HandleEndJoin(ret);
            }
            catch (Exception ex)
            {
                ServiceReportCallBackEventArgs e = new ServiceReportCallBackEventArgs();
                e.SRcallbackType = ServiceReportCallBackType.ServiceError;
                e.exception = ex;
                OnProxyCallBackEvent(e);
            }
        }
        private void OnEndUpdate(IAsyncResult iar)
        {
            try
            {
                bool ret = srIntegratorServiceClient.EndUpdate(iar);
                // Update results share HandleEndJoin, so a false Update also ends the session.
                HandleEndJoin(ret);
            }
            catch (Exception ex)
            {
                ServiceReportCallBackEventArgs e = new ServiceReportCallBackEventArgs();
                e.SRcallbackType = ServiceReportCallBackType.ServiceError;
                e.exception = ex;
                OnProxyCallBackEvent(e);
            }
        }
        private void HandleEndJoin(bool returnValue)
        {
            if (!returnValue)
            {
                Disconnect();
            }
        }
        public void OnProxyCallBackEvent(ServiceReportCallBackEventArgs e)
        {
            // Copying the delegate first keeps a concurrent unsubscribe between the null check and
            // the call from causing a null invocation.
            ServiceReportCallBackEventHandler pr = SRProxyCallBackEvent;
            if (pr != null)
            {
                pr(this, e);
            }
        }

        private void Dispose()
        {
            srIntegratorServiceClient = null;
            serviceController = null;
            srIntegratorServiceClient = null;
            SRProxyCallBackEvent = null;
        }
        #endregion
    }
    #endregion

    #region Public Enumerations
    public enum ServiceReportCallBackType
    {
        AttachmentReceived,
        ServiceError
    }
    #endregion


}
