/*
 * Process entry point. It runs SRService under the service control manager and logs in the General
 * category before ServiceBase.Run and again once Run returns after the service stops.
 */
using System.ServiceProcess;

using Microsoft.Practices.EnterpriseLibrary.Logging;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

namespace Bellatec.SR.SRIntegratorService
{
    static class Program
    {
        static void Main()
        {
            ServiceBase[] ServicesToRun;
            ServicesToRun = new ServiceBase[] { new SRService() };

            Logger.Write("Starting Service", SRLoggingCategory.General, 0, 0, System.Diagnostics.TraceEventType.Start);

            ServiceBase.Run(ServicesToRun);

            Logger.Write("Service Stopped", SRLoggingCategory.General, 0, 0, System.Diagnostics.TraceEventType.Stop);
        }
    }
}
