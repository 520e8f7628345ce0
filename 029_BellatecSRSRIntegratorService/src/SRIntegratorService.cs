/*
 * Runs one WCF endpoint for two kinds of client: service reports, which join, update, leave and
 * answer pings, and integrator apps, which register, ask for the live reports and send attachments
 * to a report. Each client session gets its own instance holding that client's callback channel.
 * Static dictionaries keep, for each report and each app, a delegate bound to the instance that
 * registered it, so any session reaches that client by invoking the stored delegate. Report
 * changes are broadcast to the registered apps through SendMsgtoIntegrator. GetServiceReports
 * pings the reports, collects ServiceReportResponse replies, returns those that answered and drops
 * the pinged ones that stayed silent.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Runtime.Remoting.Messaging;
using System.ServiceModel;
using System.Threading;

using Bellatec.SR.ServiceReportDataStructures;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.EnterpriseLibrary.Logging;

namespace Bellatec.SR.SRIntegratorService
{
    #region Delegates

    /// <summary>
    /// PerSession gives each client connection its own instance, so non-static fields belong to one
    /// client and static ones to all. Reentrant lets calls into this instance be dispatched while
    /// it is calling out, and without a synchronization context operations and callbacks run on
    /// pool threads.
    /// </summary>
    [CallbackBehavior(UseSynchronizationContext = false)]
    [ServiceBehavior(InstanceContextMode=InstanceContextMode.PerSession, ConcurrencyMode = ConcurrencyMode.Reentrant, UseSynchronizationContext = false)]
    public class SRIntegratorService : ISRIntegratorService, ISRIntegratorApp
    {
        /// <summary>
        /// Callback channel of the report client on this session, set in Join or Update and read by
        /// the delegate stored in the report registry.
        /// </summary>
        private ISRIntegratorServiceCallback SRIntegratorServicecallback;
        // Callbacks go out one at a time: Mono's WCF client proxies share a cache that concurrent
        // first calls corrupt ("key already exists"), and the notice is then lost.
        private static readonly object CallbackLock = new object();
        /// <summary>
        /// Callback channel of the integrator app on this session, set in IntegratorAppEnter and
        /// read by MySRIntegratorAppEventHandler.
        /// </summary>
        private ISRIntegratorAppCallback SRIntegratorAppcallback;
        private SRMainServiceEventHandler mySRMainServiceEventHandler;
        public delegate void SRMainServiceEventHandler(object sender, SRIntegratorServiceEventArgs e);
        private SRIntegratorEventHandler mySRIntegratorEventHandler;
        public delegate void SRIntegratorEventHandler(object sender, SRIntegratorAppEventArgs e);

        /// <summary>
        /// Report this session registered; Leave and ServiceReportResponse act on it, and it stays
        /// null in a session that never joined or updated.
        /// </summary>
        private ServiceReport myServiceReport;
        /// <summary>
        /// Reports that answered the current ping round; GetServiceReports creates it at the start
        /// of a round and sets it back to null in its finally.
        /// </summary>
        private static List<ServiceReport> activeServiceReports;
        private static object syncObj = new object();
        private static object roundSyncObj = new object();
        /// <summary>
        /// Reports pinged in the current round; CleanupTable removes only reports listed here.
        /// </summary>
        private static List<ServiceReport> pingedServiceReports = new List<ServiceReport>();
        /// <summary>
        /// Report registry. Each value is a delegate bound to the session instance that added the
        /// key, so invoking it from any session calls that report's own callback channel. Lookups
        /// go by SRUniqueID, ignoring case, not by key equality.
        /// </summary>
        private static Dictionary<ServiceReport, SRMainServiceEventHandler> myServiceReports = new Dictionary<ServiceReport, SRMainServiceEventHandler>();
        /// <summary>
        /// App registry keyed by the ID given to IntegratorAppEnter; each value is bound to that
        /// app's session.
        /// </summary>
        private static Dictionary<string, SRIntegratorEventHandler> mySRIntegrators = new Dictionary<string, SRIntegratorEventHandler>();

        /// <summary>
        /// Count of ping replies in the current round, compared with the registry size to end the
        /// wait early.
        /// </summary>
        private static int replyReceived;
        /// <summary>
        /// Set false by SendAttachment and true by AttachmentReceived; SendAttachment reads it once
        /// after its fixed wait.
        /// </summary>
        private static bool isReceiveAttCalled;
        /// <summary>
        /// Bound to the app session that last called SendAttachment; both the timeout ack and the
        /// success ack go through it.
        /// </summary>
        private static SRIntegratorEventHandler attachmentSender;
        #endregion

        #region Private Methods

        /// <summary>
        /// Linear scan comparing SRUniqueID without regard to case; each caller holds syncObj
        /// during the walk.
        /// </summary>
        private bool checkIfServiceReportExists(string srUniqueID)
        {
            foreach (ServiceReport report in myServiceReports.Keys)
            {
                if (report.SRUniqueID.Equals(srUniqueID, StringComparison.OrdinalIgnoreCase))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Same scan, returning the delegate of the first matching key, or null when none matches.
        /// </summary>
        private SRMainServiceEventHandler getSRMainServiceHandler(string srUniqueID)
        {
            SRMainServiceEventHandler myhandler;
            foreach (ServiceReport report in myServiceReports.Keys)
            {
                if (report.SRUniqueID.Equals(srUniqueID, StringComparison.OrdinalIgnoreCase))
                {
                    myhandler = null;
                    myServiceReports.TryGetValue(report, out myhandler);

                    return myhandler;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the stored key, which may be a different object from the report the caller
        /// passed.
        /// </summary>
        private ServiceReport getServiceReport(string srUniqueID)
        {
            foreach (ServiceReport report in myServiceReports.Keys)
            {
                if (report.SRUniqueID.Equals(srUniqueID, StringComparison.OrdinalIgnoreCase))
                    return report;
            }
            return null;
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// The registries are static, so any instance, including the one SRService creates just for
        /// this call, sees the live counts. Returns true only when no report and no app is
        /// registered.
        /// </summary>
        public bool CheckforHostDispose()
        {
            bool tohost = true;

            if (myServiceReports.Count > 0 || mySRIntegrators.Count > 0)
                tohost = false;

            return tohost;
        }

        /// <summary>
        /// Both registries are static, so this clears them for every session, not only this
        /// instance.
        /// </summary>
        public void Dispose()
        {
            myServiceReports = null;
            mySRIntegrators = null;
        }
        #endregion


        #region ISRIntegratorService Members

        /// <summary>
        /// Registers the caller's report unless one with the same SRUniqueID (ignoring case) is
        /// already present. On success it captures the caller's callback channel and tells every
        /// app the report joined. A duplicate is only logged and returns false without a broadcast.
        /// Any handled exception also yields false.
        /// </summary>
        public bool Join(ServiceReport serviceReport)
        {
            SRIntegratorAppEventArgs srintegratorArgs =null;
            bool bRetVal;
            ServiceReport myReport;
            try
            {
                Logger.Write(serviceReport.SRUniqueID, SRLoggingCategory.Join, 0, 0, System.Diagnostics.TraceEventType.Information);

                Logger.Write(string.Format("New Report Info:{0}, {1}, {2}", serviceReport.SRUniqueID, serviceReport.WorkorderNumber, serviceReport.Filename), SRLoggingCategory.Join, 1, 0, System.Diagnostics.TraceEventType.Information);

                // Indicators to rise the event (If returned true)
                bRetVal = false;

                // Bound to this instance, so when another session later invokes the stored
                // delegate it uses this session's callback channel.
                mySRMainServiceEventHandler = new SRMainServiceEventHandler(MySRIntegratorServiceEventHandler);

                lock (syncObj)
                {
                    if (!checkIfServiceReportExists(serviceReport.SRUniqueID) && serviceReport != null)
                    {
                        myServiceReport = serviceReport;
                        myServiceReports.Add(myServiceReport, mySRMainServiceEventHandler);
                        bRetVal = true;

                        Logger.Write("Report being added to the queue", SRLoggingCategory.Join, 1, 0, System.Diagnostics.TraceEventType.Information);
                    }
                    else
                    {
                        // The warning shows the details of the report already stored, not of the
                        // one just sent.
                        myReport = getServiceReport(serviceReport.SRUniqueID);
                        Logger.Write(string.Format("Report already exists: {0}, {1}", myReport.WorkorderNumber, myReport.Filename), SRLoggingCategory.Join, 1, 0, System.Diagnostics.TraceEventType.Warning);
                    }
                }
                if (bRetVal)
                {
                    // Captured only for a new registration; the stored delegate reads this field
                    // each time it runs.
                    SRIntegratorServicecallback = OperationContext.Current.GetCallbackChannel<ISRIntegratorServiceCallback>();
                    mySRIntegratorEventHandler = new SRIntegratorEventHandler(MySRIntegratorAppEventHandler);

                    srintegratorArgs = new SRIntegratorAppEventArgs();
                    srintegratorArgs.srIntegratorType = SRIntegratorAppType.ServiceReportJoined;
                    srintegratorArgs.serviceReport = myServiceReport;
                    // Sent outside syncObj; the calls to the apps are queued asynchronously, and
                    // Join returns without waiting for them.
                    SendMsgtoIntegrator(srintegratorArgs);
                }
                return bRetVal;
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
                return false;
            }
            finally
            {
                srintegratorArgs = null;

            }
        }

        /// <summary>
        /// Removes this session's report from the registry and tells every app it left. It acts
        /// only on myServiceReport, so a session that never joined, or has already left, returns at
        /// once and sends no notice.
        /// </summary>
        public void Leave()
        {
            SRIntegratorAppEventArgs srintegratorArgs = new SRIntegratorAppEventArgs();
            if (myServiceReport == null)
                return;
            // Logging errors are swallowed so they cannot stop the removal below.
            try
            {
                Logger.Write(myServiceReport.SRUniqueID, SRLoggingCategory.Leave, 0, 0, System.Diagnostics.TraceEventType.Information);
            }
            catch (Exception)
            {
            }
            try
            {
                lock (syncObj)
                {
                    myServiceReports.Remove(myServiceReport);
                }
                srintegratorArgs.srIntegratorType = SRIntegratorAppType.ServiceReportLeft;
                srintegratorArgs.serviceReport = myServiceReport;
                // Cleared before the broadcast, so a second Leave on this session returns early;
                // the args still hold the report.
                myServiceReport = null;
                Logger.Write("Report removed from server", SRLoggingCategory.Leave, 0, 0, System.Diagnostics.TraceEventType.Information);


                SendMsgtoIntegrator(srintegratorArgs);

            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
            finally
            {
                srintegratorArgs = null;
            }
        }

        /// <summary>
        /// Replaces the entry with the same SRUniqueID, or adds one if none exists, then broadcasts
        /// ServiceReportUpdated. Example: session X joined with ID "abc" and session Y calls Update
        /// with "ABC". The first check removes X's entry and the second adds Y's report with a
        /// delegate bound to Y, so later pings and attachments go to Y's channel.
        /// </summary>
        public bool Update(ServiceReport serviceReport)
        {
            try
            {
                // myServiceReport is null before this session's first Join or Update; the
                // exception from that is swallowed here.
                Logger.Write(myServiceReport.SRUniqueID, SRLoggingCategory.Update, 0, 0, System.Diagnostics.TraceEventType.Information);

            }
            catch (Exception)
            {
            }

            bool bRetVal = false;
            mySRMainServiceEventHandler = new SRMainServiceEventHandler(MySRIntegratorServiceEventHandler);
            SRIntegratorAppEventArgs srintegratorArgs;

            try
            {
                lock (syncObj)
                {
                    // Removal and re-add happen under one lock, so no other session sees the ID
                    // missing in between.
                    if (checkIfServiceReportExists(serviceReport.SRUniqueID) && serviceReport != null)
                    {
                        Logger.Write("Report Exists, Removing item", SRLoggingCategory.Update, 0, 0, System.Diagnostics.TraceEventType.Information);
                        myServiceReport = getServiceReport(serviceReport.SRUniqueID);
                        myServiceReports.Remove(myServiceReport);
                        myServiceReport = null;
                    }

                    // Once the match above is removed, this check passes, so an existing entry is
                    // replaced rather than kept.
                    if (!checkIfServiceReportExists(serviceReport.SRUniqueID) && serviceReport != null)
                    {
                        Logger.Write("Report does not exist, creating a new item", SRLoggingCategory.Update, 0, 0, System.Diagnostics.TraceEventType.Information);
                        myServiceReport = serviceReport;
                        myServiceReports.Add(myServiceReport, mySRMainServiceEventHandler);

                        bRetVal = true;
                    }
                }

                if (bRetVal)
                {
                    Logger.Write("Creating new event handlers", SRLoggingCategory.Update, 0, 0, System.Diagnostics.TraceEventType.Information);
                    mySRIntegratorEventHandler = new SRIntegratorEventHandler(MySRIntegratorAppEventHandler);
                    SRIntegratorServicecallback = OperationContext.Current.GetCallbackChannel<ISRIntegratorServiceCallback>();

                    srintegratorArgs = new SRIntegratorAppEventArgs();
                    srintegratorArgs.srIntegratorType = SRIntegratorAppType.ServiceReportUpdated;
                    srintegratorArgs.serviceReport = myServiceReport;
                    SendMsgtoIntegrator(srintegratorArgs);
                }

                return bRetVal;
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
                return false;
            }
            finally
            {
                // Only this field is cleared; the registry keeps its own reference to the
                // delegate.
                mySRMainServiceEventHandler = null;
            }
        }

        /// <summary>
        /// Reply to a ping that counts this session's report as alive for the current round.
        /// Outside a round the list is null, so the reply throws and goes to the exception policy
        /// without being counted.
        /// </summary>
        public void ServiceReportResponse()
        {
            try
            {
                lock (syncObj)
                {
                    activeServiceReports.Add(myServiceReport);
                    replyReceived++;
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        /// <summary>
        /// Sets the shared flag that SendAttachment checks after its wait. The app that sent the
        /// attachment gets a true acknowledgement from here.
        /// </summary>
        public void AttachmentReceived()
        {
            try
            {
                Logger.Write("Attachment Recieved by Server", SRLoggingCategory.General, 0, 0, System.Diagnostics.TraceEventType.Information);
                isReceiveAttCalled = true;
                SRIntegratorAppEventArgs srintegratorArgs = new SRIntegratorAppEventArgs();
                srintegratorArgs.srIntegratorType = SRIntegratorAppType.SendAttachmentAck;
                srintegratorArgs.returnMessage = isReceiveAttCalled;
                // Queued asynchronously on the delegate that SendAttachment bound to its own
                // session, so the ack reaches that app's callback channel.
                attachmentSender.BeginInvoke(this, srintegratorArgs, EndAsync, null);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        /// <summary>
        /// Runs on a pool thread through BeginInvoke, against the instance that registered the
        /// report, and calls that report's callback for the requested action; other srType values
        /// do nothing.
        /// </summary>
        private void MySRIntegratorServiceEventHandler(object sender, SRIntegratorServiceEventArgs e)
        {
            try
            {
                lock (CallbackLock)
                switch (e.srType)
                {
                    case SRIntegratorServiceType.ReceiveAttachment:
                        SRIntegratorServicecallback.ReceiveAttachment(e.location);
                        break;
                    case SRIntegratorServiceType.PingServiceReport:
                        SRIntegratorServicecallback.PingServiceReport();
                        break;
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
                // This Leave runs on the report's own session instance, so a failed callback drops
                // the report and tells every app it left.
                Leave();
            }
        }

        /// <summary>
        /// Completes a BeginInvoke on a report delegate; EndInvoke ends the async call and rethrows
        /// anything the handler let escape.
        /// </summary>
        private void EndAsyncMainService(IAsyncResult ar)
        {
            SRIntegratorService.SRMainServiceEventHandler del = null;
            try
            {
                AsyncResult asyncResult = (AsyncResult)ar;
                del = (SRIntegratorService.SRMainServiceEventHandler)asyncResult.AsyncDelegate;
                del.EndInvoke(ar);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }
        #endregion


        #region ISRIntegratorApp Members

        /// <summary>
        /// Registers the app under its ID with a delegate bound to this session, so broadcasts
        /// reach this session's callback channel. A repeated ID makes Dictionary.Add throw; the
        /// policy handles it and the earlier session keeps the entry.
        /// </summary>
        public void IntegratorAppEnter(string IntegratorAppID)
        {
            Logger.Write(string.Format("App Enter: (Integrator AppID={0})", IntegratorAppID), SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Information);

            try
            {
                mySRIntegratorEventHandler = new SRIntegratorEventHandler(MySRIntegratorAppEventHandler);
                SRIntegratorAppcallback = OperationContext.Current.GetCallbackChannel<ISRIntegratorAppCallback>();

                lock (syncObj)
                {
                    mySRIntegrators.Add(IntegratorAppID, mySRIntegratorEventHandler);
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
            finally
            {
                mySRIntegratorEventHandler = null;
            }


        }

        public void IntegratorAppExit(string IntegratorAppID)
        {
            Logger.Write(string.Format("App Exit: (Integrator AppID={0})", IntegratorAppID), SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Information);

            try
            {
                lock (syncObj)
                {
                    // Removing an unknown ID does nothing, since Dictionary.Remove just returns
                    // false.
                    mySRIntegrators.Remove(IntegratorAppID);
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        //sending attachment to service report
        public void SendAttachment(string to, string location)
        {
            Logger.Write(string.Format("Send Attachment: (from={0}, to={1})", to, location), SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Information);

            // Reset before the report is asked, so only an AttachmentReceived arriving during this
            // call's wait counts.
            isReceiveAttCalled = false;
            attachmentSender = new SRIntegratorEventHandler(MySRIntegratorAppEventHandler);

            SRIntegratorServiceEventArgs srserviceArgs = new SRIntegratorServiceEventArgs();
            srserviceArgs.location = location;
            srserviceArgs.srType = SRIntegratorServiceType.ReceiveAttachment;
            SRIntegratorAppEventArgs srintegratorArgs = new SRIntegratorAppEventArgs();
            srintegratorArgs.srIntegratorType = SRIntegratorAppType.SendAttachmentAck;

            try
            {
                SRMainServiceEventHandler myhandler;
                lock (syncObj)
                {
                    // Looked up by report ID under syncObj. An unknown ID throws, the policy
                    // handles it, and the app receives no ack at all.
                    myhandler = getSRMainServiceHandler(to);
                    if (myhandler == null)
                        throw new KeyNotFoundException(Constants.SRNotFound);
                }
                // Queued on the report's session; this thread waits only for the fixed pause
                // below, not for the callback.
                myhandler.BeginInvoke(this, srserviceArgs, EndAsyncMainService, null);

                Logger.Write("Pausing for message to catch up", SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Information);
                // A fixed 2.5 second wait, independent of the TimeDelay setting that
                // GetServiceReports uses.
                Thread.Sleep(2500);

                // On timeout the sending app gets a false acknowledgement. On success the true
                // acknowledgement comes from AttachmentReceived, not from here.
                if (!isReceiveAttCalled)
                {
                    Logger.Write("Attachment was not received in timelimit", SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Warning);

                    srintegratorArgs.returnMessage = false;
                    attachmentSender.BeginInvoke(this, srintegratorArgs, EndAsync, null);
                    // Servicereport does not exist
                    Leave();
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
            finally
            {
                srserviceArgs = null;
            }

        }

        /// <summary>
        /// Runs one ping round and returns the reports that replied as a new array, or null if an
        /// exception is handled. Reports pinged but silent are removed from the registry before the
        /// return.
        /// </summary>
        public ServiceReport[] GetServiceReports()
        {
            Logger.Write("GetServiceReports() called", SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Information);

            ServiceReport[] list = null;
            SRIntegratorServiceEventArgs srserviceArgs = null;

            // to consider the delay after sending message
            int timeDelay = Convert.ToInt32(ConfigurationSettings.AppSettings["TimeDelay"]);

            // One round at a time, since the list and counter are shared by all sessions.
            Monitor.Enter(roundSyncObj);
            // Monitor.Enter sits just before this try, so the Exit in finally runs only once the
            // lock is held.
            try
            {
                lock (syncObj)
                {
                    // Fresh list, pinged set and counter; replies are counted only between here
                    // and the finally.
                    activeServiceReports = new List<ServiceReport>();
                    pingedServiceReports = new List<ServiceReport>();
                    replyReceived = 0;
                }

                if (myServiceReports.Count > 0)
                {
                    srserviceArgs = new SRIntegratorServiceEventArgs();
                    srserviceArgs.srType = SRIntegratorServiceType.PingServiceReport;

                    lock (syncObj)
                    {
                        foreach (ServiceReport report in myServiceReports.Keys)
                        {
                            SRMainServiceEventHandler myhandler;
                            myhandler = null;
                            myServiceReports.TryGetValue(report, out myhandler);

                            // Recorded before the ping goes out, so CleanupTable considers only
                            // reports asked in this round.
                            pingedServiceReports.Add(report);
                            // Pings are queued asynchronously while syncObj is held; replies come
                            // back through ServiceReportResponse on each report's session.
                            myhandler.BeginInvoke(this, srserviceArgs, EndAsyncMainService, null);
                        }
                    }
                }
                else
                {
                    Logger.Write("No reports found in the system", SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Information);
                }

                // to consider the delay
                for (int i = 0; i < timeDelay; i++)
                {
                    // TimeDelay is the most whole seconds to wait, and a missing setting converts
                    // to 0, so there is no wait. Example: TimeDelay 5 and three reports replying
                    // at 0.5, 0.8 and 1.2 s. The check at 0 s finds 0, the one near 1 s finds 2,
                    // and the one near 2 s finds 3 and breaks. The count is compared with the
                    // registry size at the moment of each check.
                    if (replyReceived == myServiceReports.Count)
                        break;

                    Logger.Write("Sleeping to wait for callback response", SRLoggingCategory.AppIntegrator, 0, 0, System.Diagnostics.TraceEventType.Information);
                    Thread.Sleep(1000);
                }


                if (activeServiceReports != null)
                {
                    list = new ServiceReport[activeServiceReports.Count];
                    // Copied under syncObj so a late reply cannot change the list during the copy.
                    lock (syncObj)
                    {
                        activeServiceReports.CopyTo(list, 0);
                    }
                }
                else
                {
                    list = new ServiceReport[0];
                }


                // remove the invalid service report from the dictionary
                CleanupTable();

                return list;

            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
                return null;
            }
            finally
            {
                lock (syncObj)
                {
                    // Ends the round before roundSyncObj is released.
                    activeServiceReports = null;
                }
                list = null;
                Monitor.Exit(roundSyncObj);
            }
        }
        #endregion

        /// <summary>
        /// Runs on a pool thread against the app session the delegate is bound to and forwards the
        /// notice to that app's callback channel. Unlike the report handler, a failed callback only
        /// goes to the policy and the app stays registered.
        /// </summary>
        private void MySRIntegratorAppEventHandler(object sender, SRIntegratorAppEventArgs e)
        {
            try
            {
                lock (CallbackLock)
                switch (e.srIntegratorType)
                {
                    case SRIntegratorAppType.ServiceReportJoined:
                        SRIntegratorAppcallback.ServiceReportJoined(e.serviceReport);
                        break;
                    case SRIntegratorAppType.ServiceReportLeft:
                        SRIntegratorAppcallback.ServiceReportLeft(e.serviceReport);
                        break;
                    case SRIntegratorAppType.ServiceReportUpdated:
                        SRIntegratorAppcallback.ServiceReportUpdated(e.serviceReport);
                        break;
                    case SRIntegratorAppType.SendAttachmentAck:
                        SRIntegratorAppcallback.SendAttachmentAck(e.returnMessage);
                        break;
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        /// <summary>
        /// Queues one asynchronous call per registered app, all sharing the same args object; with
        /// no apps it does nothing, and callers return without waiting for delivery.
        /// </summary>
        private void SendMsgtoIntegrator(SRIntegratorAppEventArgs e)
        {
            try
            {
                if (mySRIntegrators.Count > 0)
                {
                    foreach (string AppID in mySRIntegrators.Keys)
                    {
                        SRIntegratorEventHandler mylocalSRIntegratorEventHandler;
                        mylocalSRIntegratorEventHandler = null;
                        mySRIntegrators.TryGetValue(AppID, out mylocalSRIntegratorEventHandler);

                        mylocalSRIntegratorEventHandler.BeginInvoke(this, e, EndAsync, null);
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        /// <summary>
        /// Completes the asynchronous app calls; the cast means only SRIntegratorEventHandler calls
        /// may name this as their end callback.
        /// </summary>
        private void EndAsync(IAsyncResult ar)
        {
            SRIntegratorEventHandler del = null;
            try
            {
                AsyncResult asyncResult = (AsyncResult)ar;
                del = (SRIntegratorEventHandler)asyncResult.AsyncDelegate;
                del.EndInvoke(ar);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        /// <summary>
        /// RemoveAll strips the reports that replied from a copy of the keys, which leaves the
        /// silent ones; those pinged in this round are then removed from the registry. Example: keys {A, B, C} and
        /// replies {A}: the copy becomes {B, C}, and both are removed.
        /// </summary>
        private void CleanupTable()
        {
            try
            {
                Logger.Write("CleanupTable() called", SRLoggingCategory.General, 
                                                0, 0, System.Diagnostics.TraceEventType.Information);

                lock (syncObj)
                {
                    // Keys are copied first because removing from a Dictionary while enumerating
                    // its keys throws.
                    ServiceReport[] currentSRList = new ServiceReport[myServiceReports.Count];
                    myServiceReports.Keys.CopyTo(currentSRList, 0);

                    List<ServiceReport> l = new List<ServiceReport>();
                    l.AddRange(currentSRList);
                    l.RemoveAll(RemoveSR);

                    foreach (ServiceReport srReport in l)
                    {
                        // This check keeps reports that joined after the pings went out. Example:
                        // D joins mid-round, is not in pingedServiceReports, and stays even though
                        // it never replied.
                        if (pingedServiceReports.Contains(srReport))
                            myServiceReports.Remove(srReport);
                    }
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.SRIntegratorExpPolicy);
            }
        }

        /// <summary>
        /// Predicate for RemoveAll that is true for reports that replied this round. It reads the
        /// static round list, so it may run only while that list is non-null, as CleanupTable does
        /// before the finally clears it.
        /// </summary>
        private static bool RemoveSR(ServiceReport sr)
        {
            if (activeServiceReports.Contains(sr))
                return true;
            return false;
        }
    }
}
