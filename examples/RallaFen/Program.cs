// Example caller of 009 RallaFen: an application's own ITelemetryEvent and the calls it makes.
// Run: mono examples/RallaFen/bin/Debug/net48/RallaFenExample.exe [gateway URL, default http://127.0.0.1:5300/api/world]
using System;
using System.Collections.Generic;
using System.Threading;
using RallaFen;

class ExampleEvent : ITelemetryEvent
{
    public enum Kind { Launch, Checkout, Start, End, Other }

    private readonly string name;
    private readonly Kind kind;
    private readonly string command;
    private readonly Dictionary<string, string> parameters = new Dictionary<string, string>();
    private readonly int threadId = Thread.CurrentThread.ManagedThreadId;
    private DateTime engagementTime = DateTime.Now;

    public ExampleEvent(string name, Kind kind, string command = null)
    {
        this.name = name;
        this.kind = kind;
        this.command = command;
        if (command != null)
            parameters["cmd_name"] = command;
    }

    public string GetName() => name;
    public Dictionary<string, string> GetParameters() => parameters;
    public void SetParameter(string key, string value) => parameters[key] = value;
    public bool IsLaunchAppEvent() => kind == Kind.Launch;
    public bool IsCheckoutFeatureEvent() => kind == Kind.Checkout;
    public bool IsOngoingEvent(out string commandText) { commandText = command; return kind == Kind.Start; }
    public bool IsEndEvent(out string commandText) { commandText = command; return kind == Kind.End; }
    public int GetThreadId() => threadId;
    public bool GetEngagementTime(out DateTime time) { time = engagementTime; return true; }
    public void SetEngagementTime(DateTime time) => engagementTime = time;
}

static class Program
{
    static void Main(string[] args)
    {
        string gateway = args.Length > 0 ? args[0] : "http://127.0.0.1:5300/api/world";
        using (var telemetry = new GrTelemetryEventsManager("G-EXAMPLE", "ga4-secret", gateway, "gateway-key",
            "RallaFenExample", "1.0.0", false, "example-umn"))
        {
            telemetry.AllSerials = "1234-5678-9012";
            telemetry.PostEvent(new ExampleEvent("launch_app", ExampleEvent.Kind.Launch));
            telemetry.PostEvent(new ExampleEvent("command_start", ExampleEvent.Kind.Start, "ExportReportCommand"));
            Thread.Sleep(250);
            telemetry.PostEvent(new ExampleEvent("command_end", ExampleEvent.Kind.End, "ExportReportCommand"));

            var amounts = telemetry.TrackConsumption("1234-5678-9012", false, "RallaFenExample",
                new Dictionary<string, double> { { "SEATS", 1 }, { "HOURS", 0.25 } }, out int status);
            Console.WriteLine("TrackConsumption: HTTP " + status);
            foreach (var amount in amounts)
                Console.WriteLine("  " + amount.Key + ": current " + amount.Value.Current + " of maximum " + amount.Value.Maximum);
        }
        Console.WriteLine("Events flushed.");
    }
}
