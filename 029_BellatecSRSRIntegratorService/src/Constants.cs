/*
 * String constants shared by the service: the app-settings key for the endpoint address, the
 * exception policy name, and message texts.
 */
using System.Collections.Generic;
using System.Linq;

namespace Bellatec.SR.SRIntegratorService
{
    class Constants
    {
        /// <summary>
        /// SRService uses this as the AppSettings key for the ServiceHost URI, both on the
        /// create-host command and when it rebuilds a faulted host.
        /// </summary>
        public const string ServiceAddress = "ServiceAddress";
        /// <summary>
        /// Every ExceptionPolicy.HandleException call in SRIntegratorService and SRService passes
        /// this name, so configuration must define a policy with it.
        /// </summary>
        public const string SRIntegratorExpPolicy = "SRIntegratorServicePolicy";
        public const string Success = "success";
        public const string Fail = "fail";
        /// <summary>
        /// SendAttachment puts this in the KeyNotFoundException it throws when no registered report
        /// matches the target ID.
        /// </summary>
        public const string SRNotFound = "The Service report could not be found in the List";
        public const string NoReplyMsg = "No reply from service report at given time";
        public const string JoinMsg = "The Service report has called join method";
        public const string UpdateMsg = "The Service report has called update method";
        public const string LeaveMsg = "The Service report has called leave method";
        public const string IntEnterMsg = "The IntegratorApp called IntegratorEnter method";
        public const string IntExitMsg = "The IntegratorApp called IntegratorExit method";
        public const string SendAttachmentMsg = "The IntegratorApp called SendAttachment method";
        public const string GetServiceRptMsg = "The IntegratorApp called GetServiceReport method";
        public const string HostCreatedMsg = "The host is being created and opened";
        public const string HostDisposedMsg = "The host is being disposed and their objects";
        public const string HostFaultedMsg = "The faulted event occur";
        public const string ReceiveAttachmentAckMsg = "The Service report has called ReceiveAttachmentAck method";
    }
}
