/*
 * Defines the duplex WCF session contract a service report client uses to join, update and leave,
 * with callbacks that push attachment locations and pings to it. Join and Update return a bool
 * reply; the rest are one-way.
 */
using Bellatec.SR.ServiceReportDataStructures;
using System.ServiceModel;
using System;

namespace Bellatec.SR.SRIntegratorService
{
    public enum SRIntegratorServiceType { ReceiveAttachment, PingServiceReport }

    [ServiceContract(SessionMode = SessionMode.Required,
                     CallbackContract = typeof(ISRIntegratorServiceCallback))]
    internal interface ISRIntegratorService
    {
        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = false)]
        bool Join(ServiceReport serviceReport);

        /// <summary>
        /// Not initiating, so Leave cannot be the first call on a session; Join or another
        /// initiating call must open it, and Leave then ends it.
        /// </summary>
        [OperationContract(IsInitiating = false, IsTerminating = true, IsOneWay = true)]
        void Leave();

        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = false)]
        bool Update(ServiceReport serviceReport);

        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = true)]
        void ServiceReportResponse();
 
        [OperationContract(IsInitiating = true, IsTerminating = false, IsOneWay = true)]
        void AttachmentReceived();
        
    }

    internal interface ISRIntegratorServiceCallback
    {
        [OperationContract(IsOneWay = true)]
        void ReceiveAttachment(String location);
       
        [OperationContract(IsOneWay = true)]
        void PingServiceReport();
    }
}
