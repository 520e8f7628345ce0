/*
 * Logging category names passed to Logger.Write, plus the two payloads handed to the service's
 * delegates: one for callbacks to a service report, one for callbacks to integrator apps.
 */
using System;
using Bellatec.SR.ServiceReportDataStructures;

namespace Bellatec.SR.SRIntegratorService
{
    public struct SRLoggingCategory
    {
        public static string General = "General";
        public static string Join = "Join";
        public static string Leave = "Leave";
        public static string Update = "Update";
        public static string AppIntegrator = "AppIntegrator";
    }

    public class SRIntegratorServiceEventArgs : EventArgs
    {
        public SRIntegratorServiceType srType;
        public ServiceReport serviceReport;
        /// <summary>
        /// Only the ReceiveAttachment callback reads this path.
        /// </summary>
        public string location;
    }

    public class SRIntegratorAppEventArgs : EventArgs
    {
        public SRIntegratorAppType srIntegratorType;
        public ServiceReport serviceReport;
        public bool returnMessage;
    }
}
