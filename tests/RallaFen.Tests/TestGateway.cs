using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using RallaFen;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace RallaFen.Tests
{
    /// <summary>
    /// In-test listener on 127.0.0.1:5310 standing where the telemetry gateway and GA4 are (App.config
    /// points the ping probe and the GA4 address here). It records each request and answers event
    /// batches with EventStatus, GET event-routing with Routing (404 when null) and consumptions with
    /// ConsumptionReply.
    /// </summary>
    sealed class TestGateway : IDisposable
    {
        public const string Url = "http://127.0.0.1:5310/api/world";
        public int EventStatus = 202;
        public string Routing;
        public int ConsumptionStatus = 200;
        public string ConsumptionReply = "{}";
        public readonly List<(string Method, string Path, string Query, string ApiKey, string Body)> Requests = new List<(string, string, string, string, string)>();
        private readonly HttpListener listener = new HttpListener();

        public TestGateway()
        {
            listener.Prefixes.Add("http://127.0.0.1:5310/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            try
            {
                while (true)
                {
                    var context = listener.GetContext();
                    var request = context.Request;
                    string body = new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd();
                    lock (Requests)
                        Requests.Add((request.HttpMethod, request.Url.AbsolutePath, request.Url.Query, request.Headers["X-Api-Key"], body));
                    string reply = "";
                    if (request.Url.AbsolutePath == "/api/event-routing")
                    {
                        context.Response.StatusCode = Routing == null ? 404 : 200;
                        reply = Routing ?? "";
                    }
                    else if (request.Url.AbsolutePath == "/api/consumptions")
                    {
                        context.Response.StatusCode = ConsumptionStatus;
                        reply = ConsumptionReply;
                    }
                    else if (request.Url.AbsolutePath == "/api/world")
                        context.Response.StatusCode = EventStatus;
                    var bytes = Encoding.UTF8.GetBytes(reply);
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                }
            }
            catch (Exception)
            {
                // listener stopped
            }
        }

        public List<string> Posted(string path)
        {
            lock (Requests)
                return Requests.Where(r => r.Method == "POST" && r.Path == path).Select(r => r.Body).ToList();
        }

        public List<string> WaitForPosts(string path, int count)
        {
            for (int i = 0; i < 100 && Posted(path).Count < count; i++)
                Thread.Sleep(100);
            return Posted(path);
        }

        public static GrTelemetryEventsManager NewManager()
            => new GrTelemetryEventsManager("G-TEST", "ga4-secret", Url, "gateway-key", "RallaFenTests", "1.0", false, "test-umn");

        public void Dispose() => listener.Close();
    }

    /// <summary>
    /// The caller's event, with its kind, command text, thread id and engagement time fixed by the test.
    /// </summary>
    sealed class TestEvent : ITelemetryEvent
    {
        public enum Kind { Launch, Checkout, Start, End, Other }

        private readonly string name;
        private readonly Kind kind;
        private readonly string command;
        private readonly int threadId;
        private DateTime time;
        public readonly Dictionary<string, string> Parameters = new Dictionary<string, string>();

        public TestEvent(string name, Kind kind = Kind.Other, string command = null, int threadId = 1, DateTime time = default)
        {
            this.name = name;
            this.kind = kind;
            this.command = command;
            this.threadId = threadId;
            this.time = time;
        }

        public string GetName() => name;
        public Dictionary<string, string> GetParameters() => Parameters;
        public void SetParameter(string key, string value) => Parameters[key] = value;
        public bool IsLaunchAppEvent() => kind == Kind.Launch;
        public bool IsCheckoutFeatureEvent() => kind == Kind.Checkout;
        public bool IsOngoingEvent(out string commandText) { commandText = command; return kind == Kind.Start; }
        public bool IsEndEvent(out string commandText) { commandText = command; return kind == Kind.End; }
        public int GetThreadId() => threadId;
        public bool GetEngagementTime(out DateTime engagementTime) { engagementTime = time; return time != default; }
        public void SetEngagementTime(DateTime engagementTime) => time = engagementTime;
    }

    /// <summary>
    /// Reads and writes the persistence file the way the program defines it: "GRTL", version 1, then
    /// records of [int32 length][UTF-8 JSON][uint32 CRC32].
    /// </summary>
    static class PersistenceFile
    {
        public static readonly string Path = System.IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Welvidex", "Licensing", "telemetry.bin");

        public static void Delete()
        {
            if (File.Exists(Path))
                File.Delete(Path);
        }

        public static uint Crc32(byte[] data)
        {
            uint crc = 0xFFFFFFFF;
            foreach (byte b in data)
            {
                crc ^= b;
                for (int j = 0; j < 8; j++)
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
            }
            return ~crc;
        }

        public static void Write(IEnumerable<string> records, bool breakCrc = false)
        {
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Path));
            using (var writer = new BinaryWriter(File.Create(Path)))
            {
                writer.Write(Encoding.ASCII.GetBytes("GRTL"));
                writer.Write((byte)1);
                foreach (var record in records)
                {
                    var bytes = Encoding.UTF8.GetBytes(record);
                    writer.Write(bytes.Length);
                    writer.Write(bytes);
                    writer.Write(Crc32(bytes) ^ (breakCrc ? 1u : 0u));
                }
            }
        }

        /// <summary>The records, after checking the header and each CRC.</summary>
        public static List<string> Read()
        {
            var records = new List<string>();
            using (var reader = new BinaryReader(File.OpenRead(Path)))
            {
                Xunit.Assert.Equal("GRTL", Encoding.ASCII.GetString(reader.ReadBytes(4)));
                Xunit.Assert.Equal(1, reader.ReadByte());
                while (reader.BaseStream.Position < reader.BaseStream.Length)
                {
                    var bytes = reader.ReadBytes(reader.ReadInt32());
                    Xunit.Assert.Equal(Crc32(bytes), reader.ReadUInt32());
                    records.Add(Encoding.UTF8.GetString(bytes));
                }
            }
            return records;
        }
    }
}
