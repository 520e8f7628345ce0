/*
 * Defines the duplex WCF contract an integrator app uses to enter, exit, list service reports and
 * send attachments. The callback interface carries join, leave and update notices for service
 * reports, and attachment acknowledgements, back to the app over the same session. SessionMode
 * Required means the binding must support sessions.
 */
using Bellatec.SR.ServiceReportDataStructures;
using System.ServiceModel;
using System;

namespace Bellatec.SR.SRIntegratorService
{
    public enum SRIntegratorAppType { ServiceReportJoined, ServiceReportLeft, ServiceReportUpdated, SendAttachmentAck, ActiveSReportsCount };

    [ServiceContract(SessionMode = SessionMode.Required,
                     CallbackContract = typeof(ISRIntegratorAppCallback))]
    internal interface ISRIntegratorApp
    {
        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = true)]
        void IntegratorAppEnter(String IntegratorAppID);

        /// <summary>
        /// Both initiating and terminating, so it can open and close a session in one call; after
        /// it, the channel carries no further operations.
        /// </summary>
        [OperationContract(IsInitiating = true, IsTerminating = true, IsOneWay = true)]
        void IntegratorAppExit(String IntegratorAppID);

        /// <summary>
        /// The only request-reply operation here, so the caller waits for the array and service
        /// faults surface as exceptions.
        /// </summary>
        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = false)]
        ServiceReport[] GetServiceReports();

        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = true)]
        void SendAttachment(String to,string location);
    }

    internal interface ISRIntegratorAppCallback
    {
        /// <summary>
        /// One-way, so the service does not wait on the app while notifying it.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void ServiceReportJoined(ServiceReport serviceReport);

        [OperationContract(IsOneWay = true)]
        void ServiceReportLeft(ServiceReport serviceReport);

        [OperationContract(IsOneWay = true)]
        void ServiceReportUpdated(ServiceReport serviceReport);

        [OperationContract(IsOneWay = true)]
        void SendAttachmentAck(Boolean returnMessage);
    }
}
