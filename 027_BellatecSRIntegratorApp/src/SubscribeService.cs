using Bellatec.SR.IntegratorDLL;

namespace Bellatec.SR.IntegratorApp
{
    /// <summary>
    /// The integrator app's side of the SR Integrator service: hands each call to the app proxy of
    /// 008. (The report editor has its own class of this name for the report side.)
    /// </summary>
    public class SubscribeService
    {
        private readonly IntegratorAppProxy integratorAppProxy;

        public SubscribeService(IntegratorAppProxy proxy)
        {
            integratorAppProxy = proxy;
        }

        public void Connect()
        {
            integratorAppProxy.Connect();
        }

        public void IntegratorAppEnter(string integratorAppId)
        {
            integratorAppProxy.IntegratorAppEnter(integratorAppId);
        }

        public void IntegratorAppExit(string integratorAppId)
        {
            integratorAppProxy.IntegratorAppExit(integratorAppId);
        }

        public void GetServiceReports()
        {
            integratorAppProxy.GetServiceReports();
        }

        public void SendAttachment(string serviceReportId, string location)
        {
            integratorAppProxy.SendAttachment(serviceReportId, location);
        }
    }
}
