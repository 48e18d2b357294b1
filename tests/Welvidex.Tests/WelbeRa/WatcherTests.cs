using System.Diagnostics;
using System.IO.Pipes;
using System.Reflection;
using System.Runtime.CompilerServices;
using DalvoVex.NamedUser;
using WelbeRa;

namespace Welvidex.Tests.WelbeRa;

public class WatcherTests
{
    private const BindingFlags Members = BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic;
    private static readonly int Pid = Environment.ProcessId;

    public WatcherTests()
    {
        NamedUserServiceClient.Reset();
        NamedUserServiceClient.Client.OdbcNamedUserUri = "http://127.0.0.1:5411/odbc";
        NamedUserServiceClient.Client.NamedUserUri = "http://127.0.0.1:5411";
        NamedUserServiceClient.Client.NamedUserProcessId = Pid.ToString();
    }

    // The constructor's Init looks up process modules through kernel32 (Windows): the tests skip it and set
    // the watcher's fields as Init leaves them.
    private static Watcher NewWatcher(params int[] trackedProcessIds)
    {
        var watcher = (Watcher)RuntimeHelpers.GetUninitializedObject(typeof(Watcher));
        typeof(Watcher).GetField("welvidexNamedUserProcessIds", Members)!.SetValue(watcher, new HashSet<int>(trackedProcessIds));
        return watcher;
    }

    private static object Call(Watcher watcher, string method, params object?[] args) =>
        typeof(Watcher).GetMethod(method, Members)!.Invoke(watcher, args)!;

    private static HashSet<int> Tracked(Watcher watcher) =>
        (HashSet<int>)typeof(Watcher).GetField("welvidexNamedUserProcessIds", Members)!.GetValue(watcher)!;

    private static bool SynchNeeded(Watcher watcher) => (bool)typeof(Watcher).GetField("synchNeeded", Members)!.GetValue(watcher)!;

    [Fact]
    public void PipeMessagesTrackProcessesAndAskForSync()
    {
        var watcher = NewWatcher();

        foreach (string message in new[] { "NamedUserProcessId=4242", "namedUserProcessId=abc", "register:77", "Ping", "" })
            Call(watcher, "HandlePipeMessage", message);

        Assert.Equal(new[] { 4242 }, Tracked(watcher));
        Assert.False(SynchNeeded(watcher));
        Call(watcher, "HandlePipeMessage", "SYNC");
        Assert.True(SynchNeeded(watcher));
    }

    [Fact]
    public void AnEndedTrackedProcessIsDroppedAndAsksForSync()
    {
        int endedId;
        using (var ended = Process.Start(new ProcessStartInfo("dotnet", "--version") { RedirectStandardOutput = true })!)
        {
            ended.WaitForExit();
            endedId = ended.Id;
        }
        var watcher = NewWatcher(Pid, endedId);
        using var stop = new CancellationTokenSource();

        Task.Run(() => Call(watcher, "StartProcessWatcher", stop.Token));
        bool synchAsked = SpinWait.SpinUntil(() => SynchNeeded(watcher), 10000);
        stop.Cancel();

        Assert.True(synchAsked);
        lock (Tracked(watcher))
            Assert.Equal(new[] { Pid }, Tracked(watcher));
    }

    [Fact]
    public void TheNamedUserClientsMessagesAreTheOnesTheWatcherHandles()
    {
        var watcher = NewWatcher();
        var messages = new List<string>();
        string pipeName = (string)typeof(Watcher).GetField("pipeName", Members)!.GetValue(null)!;
        var serverTask = Task.Run(() =>
        {
            // The next instance listens before this one closes, so no client connects in between and is lost.
            var pipe = new NamedPipeServerStream(pipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances);
            for (int i = 0; i < 5; i++)
            {
                pipe.WaitForConnection();
                var next = new NamedPipeServerStream(pipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances);
                messages.Add(new StreamReader(pipe).ReadToEnd());
                pipe.Dispose();
                pipe = next;
            }
            pipe.Dispose();
        });

        NamedAccountSorcerer.TheOneAndOnly.RegisterProcessId();
        NamedAccountSorcerer.ForceWatcherSync();
        Assert.True(NamedAccountSorcerer.ReinitializeWatcher());
        Assert.True(serverTask.Wait(10000));

        var parsed = messages.Select(message =>
        {
            var args = new object?[] { message, null, null };
            Assert.True((bool)Call(null!, "ParsePipeMessage", args));
            return args[1] + (args[2] == null ? "" : "=" + args[2].ToString()!.Trim());
        });
        Assert.Equal(new[] { "NamedUserProcessId=" + Pid, "Ping", "Sync", "Ping", "Init" }, parsed);
        foreach (string message in messages.Where(m => !m.StartsWith("Init")))
            Call(watcher, "HandlePipeMessage", message);
        Assert.Equal(new[] { Pid }, Tracked(watcher));
        Assert.True(SynchNeeded(watcher));
    }
}
