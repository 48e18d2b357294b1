using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using Xunit;
using Kind = RallaFen.Tests.TestEvent.Kind;

namespace RallaFen.Tests
{
    public class GrTelemetryEventsManagerTests : IDisposable
    {
        private readonly TestGateway gateway = new TestGateway();
        private static readonly DateTime t0 = new DateTime(2026, 1, 1, 10, 0, 0);

        public GrTelemetryEventsManagerTests() => PersistenceFile.Delete();

        public void Dispose()
        {
            gateway.Dispose();
            PersistenceFile.Delete();
            CultureInfo.DefaultThreadCurrentCulture = null;
        }

        private static string[] Values(string batch, string key)
            => Regex.Matches(batch, "\"" + key + "\":\"([^\"]*)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();

        [Fact]
        public void LaunchAndCommandGoOutInOneBatchWithExecutionTimeAndSerials()
        {
            CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("de-DE");
            using (var manager = TestGateway.NewManager())
            {
                manager.AllSerials = "SN-1;SN-2";
                var launch = new TestEvent("launch_app", Kind.Launch);
                launch.Parameters["file"] = "C:\\Temp\\\"a\"";
                manager.PostEvent(launch);
                manager.PostEvent(new TestEvent("command_start", Kind.Start, "ExportCommand", 1, t0));
                manager.PostEvent(new TestEvent("command_end", Kind.End, "ExportCommand", 1, t0.AddTicks(12505000)));
            }

            string batch = Assert.Single(gateway.Posted("/api/world"));
            Assert.Equal(new[] { "launch_app", "command_end" }, Values(batch, "name"));
            Assert.Equal(new[] { "1250.5" }, Values(batch, "execution_time"));
            Assert.Equal(new[] { "SN-1;SN-2", "SN-1;SN-2" }, Values(batch, "serial_number"));
            Assert.Contains("\"file\":\"C:\\\\Temp\\\\\\\"a\\\"\"", batch);
            Assert.Equal("gateway-key", gateway.Requests.Single(r => r.Method == "POST").ApiKey);
            Assert.Empty(gateway.Posted("/mp/collect"));
        }

        [Fact]
        public void EndEventsPairWithTheStartOfTheSameCommandOnTheSameThread()
        {
            using (var manager = TestGateway.NewManager())
                manager.PostEvents(new List<ITelemetryEvent>
                {
                    new TestEvent("command_start", Kind.Start, "Open", 1, t0),
                    new TestEvent("command_start", Kind.Start, "Open", 2, t0.AddMilliseconds(100)),
                    new TestEvent("command_end", Kind.End, "Open", 2, t0.AddMilliseconds(300)),
                    new TestEvent("command_end", Kind.End, "Open", 1, t0.AddMilliseconds(1000)),
                    new TestEvent("command_end", Kind.End, "Save", 1, t0.AddMilliseconds(2000)),
                });

            string batch = Assert.Single(gateway.Posted("/api/world"));
            Assert.Equal(new[] { "command_end", "command_end", "command_end" }, Values(batch, "name"));
            Assert.Equal(new[] { "200", "1000" }, Values(batch, "execution_time"));
        }

        [Fact]
        public void QueuedEventsGoOutInBatchesOfTwentyOrAfterFiveSeconds()
        {
            using (var manager = TestGateway.NewManager())
                manager.PostEvents(Enumerable.Range(0, 45).Select(i => (ITelemetryEvent)new TestEvent("event_" + i)).ToList());
            var batches = gateway.WaitForPosts("/api/world", 3);
            Assert.Equal(new[] { 20, 20, 5 }, batches.Select(b => Values(b, "name").Length));
            Assert.Equal("event_44", Values(batches[2], "name").Last());

            var manager2 = TestGateway.NewManager();
            manager2.PostEvent(new TestEvent("late_event"));
            System.Threading.Thread.Sleep(3000);
            Assert.Equal(3, gateway.Posted("/api/world").Count);
            Assert.Contains("late_event", gateway.WaitForPosts("/api/world", 4).Last());
            manager2.Dispose();
        }

        [Fact]
        public void EventsAreRoutedByTheGatewaysRouting()
        {
            gateway.Routing = "{\"default\":{\"save_to_ga4\":true,\"save_to_welvidex_telemetry\":false},\"events\":{"
                + "\"launch_app\":{\"save_to_ga4\":false,\"save_to_welvidex_telemetry\":true},"
                + "\"checkout\":{\"save_to_ga4\":true,\"save_to_welvidex_telemetry\":true}}}";
            using (var manager = TestGateway.NewManager())
                manager.PostEvents(new List<ITelemetryEvent> { new TestEvent("launch_app", Kind.Launch), new TestEvent("checkout", Kind.Checkout), new TestEvent("page_view") });

            Assert.Contains(gateway.Requests, r => r.Method == "GET" && r.Path == "/api/event-routing");
            string toGateway = Assert.Single(gateway.Posted("/api/world"));
            Assert.Equal(new[] { "launch_app", "checkout" }, Values(toGateway, "name"));
            Assert.Empty(Values(toGateway, "duplicated_telemetry"));
            string toGa4 = Assert.Single(gateway.Posted("/mp/collect"));
            Assert.Equal(new[] { "checkout", "page_view" }, Values(toGa4, "name"));
            Assert.Equal(new[] { "true", "true" }, Values(toGa4, "duplicated_telemetry"));
            Assert.Equal("?api_secret=ga4-secret&measurement_id=G-TEST", gateway.Requests.Single(r => r.Path == "/mp/collect").Query);
        }

        [Fact]
        public void RefusedBatchesAreKeptOnDiskAndResentAfterRecovery()
        {
            gateway.EventStatus = 503;
            using (var manager = TestGateway.NewManager())
                manager.PostEvent(new TestEvent("launch_app", Kind.Launch));
            string refused = Assert.Single(gateway.Posted("/api/world"));
            Assert.Equal(new[] { refused }, PersistenceFile.Read());

            gateway.EventStatus = 202;
            using (var manager = TestGateway.NewManager())
                manager.PostEvent(new TestEvent("page_view"));
            var posts = gateway.Posted("/api/world");
            Assert.Equal(3, posts.Count);
            Assert.Equal(new[] { "page_view" }, Values(posts[1], "name"));
            Assert.Equal(refused, posts[2]);
            Assert.False(File.Exists(PersistenceFile.Path));
        }

        [Fact]
        public void AnOversizedFileKeepsItsNewestMegabyteAndACorruptOneIsDropped()
        {
            string filler = new string('x', 10000);
            PersistenceFile.Write(Enumerable.Range(0, 220).Select(i => "{\"n\":" + i + ",\"f\":\"" + filler + "\"}"));
            gateway.EventStatus = 503;
            using (var manager = TestGateway.NewManager())
                manager.PostEvent(new TestEvent("page_view"));

            var records = PersistenceFile.Read();
            Assert.InRange(new FileInfo(PersistenceFile.Path).Length - records.Last().Length - 8, 0, 1024 * 1024);
            Assert.StartsWith("{\"n\":219,", records[records.Count - 2]);
            Assert.StartsWith("{\"n\":" + (220 - (records.Count - 1)) + ",", records[0]);
            Assert.Contains("page_view", records.Last());

            PersistenceFile.Write(new[] { "{\"corrupt\":true}" }, breakCrc: true);
            gateway.EventStatus = 202;
            using (var manager = TestGateway.NewManager())
                manager.PostEvent(new TestEvent("page_view"));
            Assert.DoesNotContain(gateway.Posted("/api/world"), b => b.Contains("corrupt"));
            Assert.False(File.Exists(PersistenceFile.Path));
        }

        [Fact]
        public void TrackConsumptionReturnsTheGatewaysFigures()
        {
            gateway.ConsumptionReply = "{\"consumption\":{\"SEATS\":{\"maximum\":5,\"current\":1},\"HOURS\":{\"maximum\":10.5,\"current\":0.25}}}";
            using (var manager = TestGateway.NewManager())
            {
                var result = manager.TrackConsumption("SN-1", true, "App", new Dictionary<string, double> { { "SEATS", 1 }, { "HOURS", 0.25 } }, out int status);
                Assert.Equal(200, status);
                Assert.Equal(new ConsumptionAmount(5, 1), result["SEATS"]);
                Assert.Equal(new ConsumptionAmount(10.5, 0.25), result["HOURS"]);
                string body = Assert.Single(gateway.Posted("/api/consumptions"));
                Assert.Contains("\"serial_number\":\"SN-1\",\"license_type\":\"internal\"", body);
                Assert.Contains("\"consumption\":{\"SEATS\":1,\"HOURS\":0.25}", body);

                gateway.ConsumptionStatus = 403;
                Assert.Empty(manager.TrackConsumption("SN-1", false, "App", new Dictionary<string, double> { { "SEATS", 1 } }, out status));
                Assert.Equal(403, status);
                Assert.Empty(manager.TrackConsumption("", false, "App", new Dictionary<string, double> { { "SEATS", 1 } }, out status));
                Assert.Equal(400, status);
            }
        }

        [Fact]
        public void TrialEventsCarryTheTrialIdOfTheDemoPathSetAfterConstruction()
        {
            const string keyPath = "Software\\Welvidex\\License Manager";
            using (var key = Registry.CurrentUser.CreateSubKey(keyPath))
                key.SetValue("RallaFenTests_TrialCode", "TRIAL-42");
            try
            {
                using (var manager = TestGateway.NewManager())
                {
                    manager.Trial = true;
                    manager.DemoASRPath = "RallaFenTests";
                    manager.PostEvent(new TestEvent("page_view"));
                }
                Assert.Equal(new[] { "TRIAL-42" }, Values(Assert.Single(gateway.Posted("/api/world")), "trial_id"));
            }
            finally
            {
                using (var key = Registry.CurrentUser.OpenSubKey(keyPath, true))
                    key.DeleteValue("RallaFenTests_TrialCode", false);
            }
        }
    }
}
