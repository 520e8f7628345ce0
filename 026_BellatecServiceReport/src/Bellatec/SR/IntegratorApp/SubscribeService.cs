namespace Bellatec.SR.IntegratorApp
{
    using System;
    using System.Reflection;
    using Bellatec.ServiceReport;
    using Bellatec.SR.IntegratorDLL;
    using Bellatec.SR.ServiceReportDataStructures;

    /// <summary>
    /// Class SubscribeService.
    /// </summary>
    public class SubscribeService
    {
        /// <summary>
        /// Constant exception handling tag.
        /// </summary>
        private const string SRExceptionPolicy = "ServiceReportExceptionPolicy";

        /// <summary>
        /// The private Service Join proxy.
        /// </summary>
        private ServiceReportProxy serviceReportproxysingleton = null;

        /// <summary>
        /// ReceiveAttachmentEventHandler Class
        /// </summary>
        /// <param name="sender">The sender object.</param>
        /// <param name="re">The re.</param>
        public delegate void ReceiveAttachmentEventHandler(object sender, ReceiveAttachmentEventArgs re);

        /// <summary>
        /// To handle ReceiveAttachmentEvent
        /// </summary>
        public event ReceiveAttachmentEventHandler ReceiveAttachment;

        /// <summary>
        /// Initializes a new instance of the <see cref="SubscribeService"/> class.
        /// </summary>
        public SubscribeService()
        {
            try
            {
                // If GetInstance throws, the failure is only logged and the proxy stays null.
                // Every later call then fails on it, and only AbortConnection lets that failure
                // reach the caller.
                this.serviceReportproxysingleton = ServiceReportProxy.GetInstance();           
            }
            catch (InvalidOperationException e)
            {
                // Every failure in this class is logged with the same two codes, so only the
                // method name or message tells the log entries apart.
                ExceptionWriter.WriteToDBLog(1021, 3011, MethodBase.GetCurrentMethod().Name, e.Message);                
            }
        }

        /// <summary>
        /// Connect to SRIntegrator
        /// </summary>
        public void Connect()
        {
            try
            {
                this.serviceReportproxysingleton.Connect();
                // The handler is only attached after Connect returns. If Connect throws, no
                // callbacks are subscribed, and calling Connect again adds another handler, so
                // each callback would reach this instance twice.
                this.serviceReportproxysingleton.SRProxyCallBackEvent += new ServiceReportProxy.ServiceReportCallBackEventHandler(this.ServiceReportCallBackEvent);              
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1021, 3011, MethodBase.GetCurrentMethod().Name, e.Message);                
            }
        }

        /// <summary>
        /// Join a SR.
        /// </summary>
        /// <param name="sr">The SR object to be joined.</param>
        public void Join(ServiceReport sr)
        {
            try
            {
                this.serviceReportproxysingleton.Join(sr);
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1021, 3011, MethodBase.GetCurrentMethod().Name, e.Message);                
            }
        }

        /// <summary>
        /// Leave a SR.
        /// </summary>
        public void Leave()
        {
            try
            {
                this.serviceReportproxysingleton.Leave();
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1021, 3011, MethodBase.GetCurrentMethod().Name, e.Message);                
            }
        }

        /// <summary>
        /// Update a SR.
        /// </summary>
        /// <param name="sr">The SR object.</param>
        public void Update(ServiceReport sr)
        {
            try
            {
                this.serviceReportproxysingleton.Update(sr);
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1021, 3011, MethodBase.GetCurrentMethod().Name, e.Message);                
            }
        }

        /// <summary>
        /// Abort connection
        /// </summary>
        public void AbortConnection()
        {
            // Unlike the other calls, a failure here is not caught or logged, so it goes straight
            // to the caller.
            this.serviceReportproxysingleton.Disconnect();
        }

        /// <summary>
        /// Destructors this instance.
        /// </summary>
        ~SubscribeService()
        {
            // Clearing the field in a finalizer does not unsubscribe the handler or disconnect the
            // proxy.
            this.serviceReportproxysingleton = null;
        }

        /// <summary>
        /// A Callback handler.
        /// </summary>
        /// <param name="sender">The sender object.</param>
        /// <param name="e">Event Arguments.</param>
        private void ServiceReportCallBackEvent(object sender, ServiceReportCallBackEventArgs e)
        {
            try
            {
                // Only attachment and error callbacks are handled. Any other callback type is
                // ignored.
                switch (e.SRcallbackType)
                {
                    case ServiceReportCallBackType.AttachmentReceived:
                        this.OnReceiveAttachment(e.location);
                        break;
                    case ServiceReportCallBackType.ServiceError:
                        // Service errors are logged with the source the service reported instead
                        // of this method's name. This relies on the callback carrying a non-null
                        // exception.
                        ExceptionWriter.WriteToDBLog(1021, 3011, e.exception.Source, e.exception.Message);
                        break;                    
                }
            }
            catch (ApplicationException m)
            {
                // Only ApplicationException is caught here, so any other exception thrown by a
                // listener goes back to the proxy that raised the callback.
                ExceptionWriter.WriteToDBLog(1021, 3011, MethodBase.GetCurrentMethod().Name, m.Message);                
            }
        }

        /// <summary>
        /// Called when [receive attachment].
        /// </summary>
        /// <param name="location">The attachment location.</param>
        private void OnReceiveAttachment(string location)
        {
            ReceiveAttachmentEventArgs e = new ReceiveAttachmentEventArgs();
            // The location string is passed to listeners as given, with no check, even when it is
            // null or empty.
            e.attachmentLocation = location;
            // Copying the event to a local first means a listener that unsubscribes on another
            // thread between the null check and the call cannot make the call hit null.
            ReceiveAttachmentEventHandler handler = this.ReceiveAttachment;
            if (handler != null)
            {
                handler(this, e);
            }
        }
    }

    /// <summary>
    /// Class ReceiveAttachmentEventArgs
    /// </summary>
    public class ReceiveAttachmentEventArgs : EventArgs 
    {
        /// <summary>
        /// The prop attachment location
        /// </summary>
        public string attachmentLocation;
    }
}
