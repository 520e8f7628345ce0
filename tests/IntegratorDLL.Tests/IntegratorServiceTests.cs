/*
 * Checks the service's report registry and its notices to apps through two kinds of client. One
 * kind is the per-process proxies, whose callbacks arrive as events. The other is generated
 * clients with AppCallback, used for extra apps. EnterApp registers the proxy app and records
 * every callback in notices and each returned list in listed, and the tests poll both with
 * Wait.For. OtherReport adds reports on separate sessions that either answer the service's pings
 * or stay silent, so the tests can see a listing keep or drop a report.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Linq;
using System.ServiceModel;
using System.Threading.Tasks;
using Bellatec.SR.IntegratorDLL;
using Bellatec.SR.ServiceReportDataStructures;
using Xunit;

namespace IntegratorDLL.Tests
{
    /// <summary>Reports (as 026 calls 008) and integrator apps (as 027 calls 008) through the running service.</summary>
    [Collection("service")]
    public class IntegratorServiceTests : IClassFixture<FreshService>
    {
        /// <summary>
        /// Written by callback handlers while the test thread reads it, hence a concurrent queue.
        /// Notices from earlier EnterApp calls in the same test stay in it.
        /// </summary>
        private readonly ConcurrentQueue<IntegratorAppCallBackEventArgs> notices = new ConcurrentQueue<IntegratorAppCallBackEventArgs>();
        /// <summary>
        /// The tests reset this to null before each list call, so the next Wait.For sees only a
        /// fresh answer.
        /// </summary>
        private ServiceReport[] listed;

        private IntegratorAppProxy EnterApp()
        {
            IntegratorAppProxy app = IntegratorAppProxy.GetInstance();
            // Each EnterApp call adds another pair of handlers to the instance GetInstance
            // returns.
            app.IntegratorProxyCallBackEvent += (s, e) => notices.Enqueue(e);
            app.IntegratorProxyEvent += (s, e) => listed = e.list;
            app.IntegratorAppEnter(Guid.NewGuid().ToString());
            // A two-way call after the one-way Enter on the same session: the app is registered once it returns.
            app.GetServiceReports();
            // The list is awaited through the list event rather than taken from the call.
            Assert.True(Wait.For(() => listed != null));
            // Cleared so a caller that lists again waits for its own answer.
            listed = null;
            return app;
        }

        private bool Noticed(IntegratorAppCallBackType type, string id)
        {
            // Matches both the type and the report ID. Notices that carry no report are skipped by
            // the null check.
            return notices.Any(n => n.integratorcallbackType == type && n.serviceReport != null && n.serviceReport.SRUniqueID == id);
        }

        [Fact]
        public void AReportJoinsUpdatesAndLeavesAndAppsAreTold()
        {
            EnterApp();
            ServiceReportProxy report = ServiceReportProxy.GetInstance();
            report.Connect();
            report.Join(Wait.Report("join-1"));
            Assert.True(Wait.For(() => Noticed(IntegratorAppCallBackType.ServiceReportJoined, Wait.Id("join-1"))));

            report.Update(Wait.Report("join-1", "WO-2"));
            // Matched by the new work order, because the report keeps the same ID and its earlier
            // notices carry that ID too.
            Assert.True(Wait.For(() => notices.Any(n => n.integratorcallbackType == IntegratorAppCallBackType.ServiceReportUpdated
                && n.serviceReport.WorkorderNumber == "WO-2")));

            var watch = Stopwatch.StartNew();
            report.Leave();
            // The ten-second limit is checked only after Leave has returned.
            Assert.True(watch.Elapsed.TotalSeconds < 10, "Leave took " + watch.Elapsed);
            Assert.True(Wait.For(() => Noticed(IntegratorAppCallBackType.ServiceReportLeft, Wait.Id("join-1"))));
        }

        [Fact]
        public void TheListKeepsReportsThatAnswerAndDropsSilentOnes()
        {
            IntegratorAppProxy app = EnterApp();
            using (new OtherReport(Wait.Report("answers-1"), true))
            using (new OtherReport(Wait.Report("silent-1"), false))
            {
                // Listing makes the service ping both reports. Only the one that answers is
                // expected in the list.
                app.GetServiceReports();
                Assert.True(Wait.For(() => listed != null));
                Assert.Contains(listed, r => r.SRUniqueID == Wait.Id("answers-1"));
                Assert.DoesNotContain(listed, r => r.SRUniqueID == Wait.Id("silent-1"));

                // The silent report was dropped from the service's registry: a new Join of its ID is accepted.
                using (var again = new OtherReport(null, true))
                    Assert.True(again.Client.Join(Wait.Report("silent-1")));
            }
        }

        [Fact]
        public void TwoAppsListingAtOnceBothGetTheAnsweringReport()
        {
            var clients = new SRIntegratorAppClient[2];
            var ids = new string[2];
            for (int i = 0; i < 2; i++)
            {
                clients[i] = new SRIntegratorAppClient(new InstanceContext(new AppCallback(new ConcurrentQueue<string>())));
                ids[i] = Guid.NewGuid().ToString();
                clients[i].IntegratorAppEnter(ids[i]);
                // As in EnterApp, the two-way list call after the one-way Enter ensures each app
                // is registered before the test goes on.
                clients[i].GetServiceReports();
            }
            try
            {
                using (new OtherReport(Wait.Report("answers-2"), true))
                {
                    // Both lists are requested at once on pool threads, so the service handles two
                    // overlapping listings. Result blocks until each call returns.
                    var lists = clients.Select(c => Task.Run(() => c.GetServiceReports())).ToArray();
                    foreach (var list in lists)
                        Assert.Contains(list.Result, r => r.SRUniqueID == Wait.Id("answers-2"));

                    // The report is still registered: a second Join of its ID is refused.
                    using (var again = new OtherReport(null, true))
                        Assert.False(again.Client.Join(Wait.Report("answers-2")));
                }
            }
            finally
            {
                // Each app exits under the ID it entered with, even when an assertion above has
                // failed.
                for (int i = 0; i < 2; i++)
                    clients[i].IntegratorAppExit(ids[i]);
            }
        }

        [Fact]
        public void TheAttachmentAckGoesOnlyToTheSendingApp()
        {
            IntegratorAppProxy app = EnterApp();
            var otherAppNotices = new ConcurrentQueue<string>();
            // A second app with its own queue, to show that the ack goes only to the sender while
            // other notices reach it.
            var otherApp = new SRIntegratorAppClient(new InstanceContext(new AppCallback(otherAppNotices)));
            string otherAppId = Guid.NewGuid().ToString();
            otherApp.IntegratorAppEnter(otherAppId);
            // Ensures the second app is registered before the report joins.
            otherApp.GetServiceReports();

            ServiceReportProxy report = ServiceReportProxy.GetInstance();
            string received = null;
            ServiceReportProxy.ServiceReportCallBackEventHandler onAttachment = (s, e) =>
            {
                if (e.SRcallbackType == ServiceReportCallBackType.AttachmentReceived) received = e.location;
            };
            report.SRProxyCallBackEvent += onAttachment;
            try
            {
                report.Connect();
                report.Join(Wait.Report("ack-1"));
                Assert.True(Wait.For(() => Noticed(IntegratorAppCallBackType.ServiceReportJoined, Wait.Id("ack-1"))));

                // The entered proxy app sends to the report by ID, and the handler above records
                // where the report was told the attachment is.
                app.SendAttachment(Wait.Id("ack-1"), "/tmp/ack-1.pdf");
                Assert.True(Wait.For(() => received == "/tmp/ack-1.pdf"));
                // The sender's ack must arrive with returnMessage set to true.
                Assert.True(Wait.For(() => notices.Any(n => n.integratorcallbackType == IntegratorAppCallBackType.SendAttachmentAck && n.returnMessage)));

                // A notice sent after the ack reaches the other app, which got no ack.
                report.Update(Wait.Report("ack-1", "WO-3"));
                Assert.True(Wait.For(() => otherAppNotices.Any(n => n.StartsWith("updated"))));
                // "ack" is the exact entry AppCallback enqueues for an acknowledgement.
                Assert.DoesNotContain("ack", otherAppNotices);
            }
            finally
            {
                // The handler is removed before Leave, so later tests using this proxy do not
                // write to this test's local.
                report.SRProxyCallBackEvent -= onAttachment;
                report.Leave();
                otherApp.IntegratorAppExit(otherAppId);
            }
        }

        [Fact]
        public void TheAppProxyConnectsAgainAfterADisconnect()
        {
            // A session of its own: on Mono, aborting a session the service has been busy with can lose
            // the next connection to that endpoint.
            IntegratorAppProxy.GetInstance().Connect();
            IntegratorAppProxy app = EnterApp();
            var watch = Stopwatch.StartNew();
            // DisConnect is timed the same way as Leave, with the check made only after it
            // returns.
            app.DisConnect();
            Assert.True(watch.Elapsed.TotalSeconds < 10, "DisConnect took " + watch.Elapsed);

            // Enters and lists again through the same proxy.
            EnterApp();
        }
    }
}
