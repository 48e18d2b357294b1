using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace WelbeRa;

public class Watcher
{
    private static int tick = 60000;
    private static int synchLimit = 1 * 60 * 60 * 1000; // 1 hour
    private static string pipeName = $"{Constants.WatcherPipeName}_{Security.SessionId}";

    [DllImport("psapi.dll", SetLastError = true)]
    private static extern bool EnumProcessModules(IntPtr hProcess, [Out] IntPtr[] lphModule, uint cb, [MarshalAs(UnmanagedType.U4)] out uint lpcbNeeded);
    [DllImport("psapi.dll", CharSet = CharSet.Auto, SetLastError = true)]
    private static extern uint GetModuleFileNameEx(IntPtr hProcess, IntPtr hModule, [Out] StringBuilder lpBaseName, [In][MarshalAs(UnmanagedType.U4)] int nSize);
    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern IntPtr OpenProcess(uint processAccess, bool bInheritHandle, int processId);
    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern bool CloseHandle(IntPtr hObject);
    private const uint PROCESS_QUERY_INFORMATION = 0x0400;
    private const uint PROCESS_VM_READ = 0x0010;

    private HashSet<int> welvidexNamedUserProcessIds = new HashSet<int>();
    private bool synchNeeded = true;

    public enum PipeMessage
    {
        Invalid,
        Init,
        Ping,
        NamedUserProcessId,
        Sync
    }

    public Watcher()
    {
        Init();
    }

    public bool Init(bool resetClient = true)
    {
        return InitInternal(resetClient);
    }
    private bool InitInternal(bool resetClient)
    {
        var result = false;
        synchNeeded = true;
        if (resetClient)
        {
            NamedUserServiceClient.Reset();
        }

        var namedUserClient = NamedUserServiceClient.Client;
        namedUserClient.Init(this);

        var newProcess = new Process();
        newProcess.StartInfo = new ProcessStartInfo
        {
            Arguments = Constants.ArgumentIsSubprocess,
            FileName = AssemblyPath,
            RedirectStandardOutput = true,
            UseShellExecute = false,
            CreateNoWindow = true
        };

        string[] results;
        using (var process = newProcess)
        {
            process.Start();
            var serverInfo = process.StandardOutput.ReadLine();
            results = serverInfo?.Split(';');
            process.WaitForExit();
        }
        
        if (results != null && results.Length == 3)
        {
            namedUserClient.OdbcNamedUserUri = results[0];
            namedUserClient.NamedUserUri = results[1];
            namedUserClient.NamedUserProcessId = results[2];
            result = !string.IsNullOrEmpty(namedUserClient.NamedUserProcessId);
        }

        // Repopulate the set of Welvidex processes related to the NamedUserUri
        foreach (var processId in FindAllWelvidexProcessIds())
            AddNamedUserProcessId(processId);

        return result;
    }

    private void Pong()
    {
    }

    private static HashSet<int> FindAllWelvidexProcessIds()
    {
        var result = new HashSet<int>();
        var ids = Process.GetProcesses().Select(process => process.Id).ToList();
        foreach (int id in ids)
        {
            var modules = GetLoadedModules(id);
            if (modules != null && modules.Any(m => m != null && m.Contains(@"\Common Files\Welvidex\NamedUserUri.exe", StringComparison.OrdinalIgnoreCase)))
            {
                result.Add(id);
            }
        }
        return result;
    }

    public async Task ExecuteAsync()
    {
        var cts = new CancellationTokenSource();

        void eventHandler(object sender, ConsoleCancelEventArgs eventArgs)
        {
            eventArgs.Cancel = true;
            cts.Cancel();
        }

        try
        {
            Console.CancelKeyPress += eventHandler;

            var namedPipeTask = Task.Run(() => StartNamedPipeServer(cts.Token), cts.Token);
            var processWatcherTask = Task.Run(() => StartProcessWatcher(cts.Token), cts.Token);

            await Task.WhenAny(namedPipeTask, processWatcherTask);
        }
        finally
        {
            cts.Dispose();
        }
    }
    private void StartNamedPipeServer(CancellationToken stoppingToken)
    {
        while (!stoppingToken.IsCancellationRequested)
        {
            // Allow all users to connect to the watcher, even though it runs as admin.
            //
            var ps = new PipeSecurity();
            using (var currentIdentity = WindowsIdentity.GetCurrent())
            {
                ps.AddAccessRule(new PipeAccessRule(currentIdentity.User, PipeAccessRights.FullControl, System.Security.AccessControl.AccessControlType.Allow));
            }
            ps.AddAccessRule(new PipeAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), PipeAccessRights.ReadWrite | PipeAccessRights.ReadPermissions | PipeAccessRights.Synchronize, System.Security.AccessControl.AccessControlType.Allow));

            using var pipeServer = NamedPipeServerStreamAcl.Create(
                pipeName,
                PipeDirection.InOut,
                1,
                PipeTransmissionMode.Byte,
                PipeOptions.None,
                1024, 1024, ps);
            pipeServer.WaitForConnection();
            try
            {
                using StreamReader reader = new StreamReader(pipeServer);
                var message = HandlePipeMessage(reader.ReadToEnd());
                if (!string.IsNullOrWhiteSpace(message))
                {
                    using StreamWriter writer = new StreamWriter(pipeServer);
                    writer.AutoFlush = true;
                    writer.WriteLine(message);
                }
            }
            catch
            {
            }
        }
    }
    private void StartProcessWatcher(CancellationToken stoppingToken)
    {
        int totalTime = 0;

        // synchLimit is the interval where we do a forced synch.
        try
        {
            while (!stoppingToken.IsCancellationRequested)
            {
                if (synchNeeded || totalTime >= synchLimit)
                {
                    synchNeeded = !(NamedUserServiceClient.Client?.SynchNamedUser(FindAllWelvidexProcessIds().Select(id => id.ToString()).ToArray()) ?? false);
                    if (!synchNeeded)
                        totalTime = 0;
                }

                lock (this.welvidexNamedUserProcessIds)
                {
                    if (welvidexNamedUserProcessIds.Count > 0)
                    {
                        var allProcessIds = Process.GetProcesses().Select(process => process.Id).ToList();
                        IEnumerable<int> processIds = welvidexNamedUserProcessIds.Where(id => !allProcessIds.Contains(id));
                        foreach (int processId in processIds)
                            RemoveNamedUserProcessId(processId);
                    }
                }

                Thread.Sleep(tick);
                totalTime += tick;
            }
        }
        catch (OperationCanceledException) { }
    }
    private string HandlePipeMessage(string message)
    {
        string result = null;
        if (ParsePipeMessage(message, out var key, out var value))
        {
            switch (key)
            {
                case PipeMessage.Init:
                    Init();
                    break;
                case PipeMessage.Ping:
                    Pong();
                    break;
                case PipeMessage.NamedUserProcessId:
                    if (int.TryParse(value, out int processId))
                        AddNamedUserProcessId(processId);
                    break;
                case PipeMessage.Sync:
                    var namedUserClient = NamedUserServiceClient.Client;
                    if (namedUserClient == null || string.IsNullOrWhiteSpace(namedUserClient.OdbcNamedUserUri) || string.IsNullOrWhiteSpace(namedUserClient.NamedUserUri) || string.IsNullOrWhiteSpace(namedUserClient.NamedUserProcessId))
                        Init();
                    else
                        synchNeeded = true;
                    break;
            }
        }
        return result;
    }
    private void AddNamedUserProcessId(int processId)
    {
        lock (welvidexNamedUserProcessIds)
        {
            welvidexNamedUserProcessIds.Add(processId);
        }
    }
    private void RemoveNamedUserProcessId(int processId)
    {
        bool removed = false;
        lock (welvidexNamedUserProcessIds)
        {
            if (welvidexNamedUserProcessIds.Contains(processId))
            {
                welvidexNamedUserProcessIds.Remove(processId);
                removed = true;
            }
        }

        if (removed && !(NamedUserServiceClient.Client?.IsRunning(processId) ?? true))
            synchNeeded = true;
    }
    private void ClearNamedUserProcessIds()
    {
        lock (welvidexNamedUserProcessIds)
        {
            welvidexNamedUserProcessIds.Clear();
        }
    }

    private static string[] GetLoadedModules(int processId)
    {
        IntPtr processHandle = OpenProcess(PROCESS_QUERY_INFORMATION | PROCESS_VM_READ, false, processId);
        if (processHandle != IntPtr.Zero)
        {
            try
            {
                IntPtr[] modulePtrs = new IntPtr[1024];
                uint cb = (uint)(Marshal.SizeOf(typeof(IntPtr)) * modulePtrs.Length);
                if (EnumProcessModules(processHandle, modulePtrs, cb, out cb))
                {
                    int moduleCount = (int)(cb / Marshal.SizeOf(typeof(IntPtr)));
                    string[] modules = new string[moduleCount];
                    for (int i = 0; i < moduleCount; i++)
                    {
                        StringBuilder sb = new StringBuilder(1024);
                        GetModuleFileNameEx(processHandle, modulePtrs[i], sb, sb.Capacity);
                        modules[i] = sb.ToString();
                    }
                    return modules;
                }
            }
            finally
            {
                CloseHandle(processHandle);
            }
        }
        return null;
    }

    private static bool ParsePipeMessage(string message, out PipeMessage key, out string value)
    {
        key = PipeMessage.Invalid;
        value = null;
        if (string.IsNullOrWhiteSpace(message))
            return false;

        string keyString = message;
        int equals = message.IndexOf('=');
        if (equals >= 0)
        {
            keyString = message.Substring(0, equals);
            value = message.Substring(equals + 1);
        }
        return Enum.TryParse<PipeMessage>(keyString, true, out key);
    }
}
