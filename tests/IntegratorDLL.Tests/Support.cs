using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Linq;
using System.ServiceModel;
using System.ServiceProcess;
using System.Threading;
using Bellatec.SR.IntegratorDLL;
using Bellatec.SR.ServiceReportDataStructures;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace IntegratorDLL.Tests
{
    /// <summary>Stops the SR Integrator service at the end when the tests started it (008 starts it on first use).</summary>
    public sealed class ServiceFixture : IDisposable
    {
        private readonly bool wasRunning = new ServiceController("SRIntegratorService").Status == ServiceControllerStatus.Running;

        public void Dispose()
        {
            if (!wasRunning)
                new ServiceController("SRIntegratorService").Stop();
        }
    }

    /// <summary>
    /// Each test class starts on a new service (as the proxies of 008 find it running once a process has
    /// made them): on Mono, a service that has had many sessions come and go can lose a new connection
    /// (its net.tcp listener never answers it).
    /// </summary>
    public sealed class FreshService
    {
        public FreshService()
        {
            var service = new ServiceController("SRIntegratorService");
            if (service.Status == ServiceControllerStatus.Running)
            {
                IntegratorAppProxy.GetInstance().DisConnect();
                service.Stop();
            }
            service.Start();

            // On Mono the sends of one kind share a serializer cache that is filled on first use and is not
            // safe for concurrent first use (several apps or reports at once): one app and one report take
            // the first notice and ping of each kind here.
            service.ExecuteCommand(255);
            var seen = Notices = new ConcurrentQueue<string>();
            // Kept open for the service's life: a session ending here could cost the next connection.
            app = new SRIntegratorAppClient(new InstanceContext(new AppCallback(seen)));
            app.IntegratorAppEnter(Guid.NewGuid().ToString());
            using (var report = new OtherReport(Wait.Report("first"), true))
            {
                app.GetServiceReports();
                report.Client.Update(Wait.Report("first"));
            }
            Assert.True(Wait.For(() => seen.Contains("left")));
        }

        private static SRIntegratorAppClient app;

        /// <summary>What the service has told an app since this service started: "joined", "left", "updated &lt;file&gt;".</summary>
        public static ConcurrentQueue<string> Notices;
    }

    sealed class AppCallback : ISRIntegratorAppCallback
    {
        private readonly ConcurrentQueue<string> seen;
        public AppCallback(ConcurrentQueue<string> seen) { this.seen = seen; }
        public void ServiceReportJoined(ServiceReport serviceReport) { seen.Enqueue("joined"); }
        public void ServiceReportLeft(ServiceReport serviceReport) { seen.Enqueue("left"); }
        public void ServiceReportUpdated(ServiceReport serviceReport) { seen.Enqueue("updated " + serviceReport.Filename); }
        public void SendAttachmentAck(bool returnMessage) { seen.Enqueue("ack"); }
    }

    [CollectionDefinition("service")]
    public class ServiceCollection : ICollectionFixture<ServiceFixture> { }

    static class Wait
    {
        public static bool For(Func<bool> condition, int seconds = 20)
        {
            var watch = Stopwatch.StartNew();
            while (!condition())
            {
                if (watch.Elapsed.TotalSeconds > seconds)
                    return false;
                Thread.Sleep(50);
            }
            return true;
        }

        /// <summary>Report IDs of this run (the service keeps reports of earlier runs until they fail a ping).</summary>
        public static string Id(string name)
        {
            return name + "-" + Run;
        }

        private static readonly string Run = Guid.NewGuid().ToString("N").Substring(0, 8);

        public static ServiceReport Report(string name, string workOrder = "WO-1")
        {
            return new ServiceReport(Id(name), workOrder, "SN-1", "2024-05-01", "E-1", "Customer", "/tmp/" + Id(name) + ".stw");
        }
    }

    /// <summary>
    /// A second open report, on its own session through 008's service client (the report proxy is one
    /// per process); it answers the service's pings when told to.
    /// </summary>
    sealed class OtherReport : ISRIntegratorServiceCallback, IDisposable
    {
        public readonly SRIntegratorServiceClient Client;
        private readonly bool answers;

        public OtherReport(ServiceReport report, bool answers)
        {
            this.answers = answers;
            Client = new SRIntegratorServiceClient(new InstanceContext(this));
            if (report != null)
                Assert.True(Client.Join(report));
        }

        public void ReceiveAttachment(string location) { }

        public void PingServiceReport()
        {
            if (answers)
                Client.ServiceReportResponse();
        }

        /// <summary>
        /// Leave ends the session on the service's side. (No Abort straight after it: on Mono a connection
        /// reset while the service reads the Leave leaves its listener dropping the next connection.)
        /// </summary>
        public void Dispose()
        {
            Client.Leave();
        }
    }
}
