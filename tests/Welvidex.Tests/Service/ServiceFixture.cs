using System.Diagnostics;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

namespace Welvidex.Tests.Service;

/// <summary>
/// Runs the built updater service (its apphost, with --shadow: the installed-copy mode) in its own temp, home and
/// data folders, so its pipe socket and database are private to the tests.
/// </summary>
public class ServiceFixture : IDisposable
{
    private Process _service;
    private readonly ProcessStartInfo _serviceStart;
    private readonly Process? _updateServer;

    public string Root { get; } = Directory.CreateTempSubdirectory("svc-tests").FullName;

    public string TempDir => Path.Combine(Root, "tmp");

    public string DatabasePath => Path.Combine(Root, "data", "Welvidex", "Updater", "welvidex-updater.adb");

    public string SocketPath => Path.Combine(TempDir, "CoreFxPipe_WelvidexUpdaterPipe");

    public string PackagesDir => Path.Combine(Root, "packages");

    public ServiceFixture() : this(null)
    {
    }

    /// <summary>With a port, the update web API stand-in (stubs/UpdateWebApi) serves <see cref="PackagesDir"/> there first.</summary>
    protected ServiceFixture(int? updateServerPort)
    {
        Directory.CreateDirectory(TempDir);
        Directory.CreateDirectory(Path.Combine(Root, "data"));
        Directory.CreateDirectory(PackagesDir);
        var service = StartInfo(ServicePath, "--shadow");
        if (updateServerPort is { } port)
        {
            if (TryConnect(port))
                throw new InvalidOperationException($"Port {port} is already in use.");
            var url = $"http://127.0.0.1:{port}";
            _updateServer = Process.Start(StartInfo("dotnet", UpdateServerPath, "--packages", PackagesDir, "--urls", url))!;
            service.Environment["WebApiClient__BaseUrl"] = $"{url}/api/updates/";
        }

        _serviceStart = service;
        _service = Process.Start(service)!;
        try
        {
            if (_updateServer is not null)
                WaitFor(() => TryConnect(updateServerPort!.Value), _updateServer);
            WaitFor(() => File.Exists(SocketPath), _service);
        }
        catch
        {
            Dispose();
            throw;
        }
    }

    /// <summary>Stops the service and starts it again on the same folders.</summary>
    public void Restart()
    {
        _service.Kill(entireProcessTree: true);
        _service.WaitForExit(10_000);
        _service.Dispose();
        File.Delete(SocketPath);
        _service = Process.Start(_serviceStart)!;
        WaitFor(() => File.Exists(SocketPath), _service);
    }

    private static void WaitFor(Func<bool> ready, Process process)
    {
        var deadline = DateTime.UtcNow.AddSeconds(60);
        while (!ready())
        {
            if (process.HasExited || DateTime.UtcNow > deadline)
                throw new InvalidOperationException($"{process.StartInfo.FileName} did not start: {process.StandardError.ReadToEnd()}");
            Thread.Sleep(100);
        }
    }

    private static bool TryConnect(int port)
    {
        using var client = new TcpClient();
        try
        {
            client.Connect("127.0.0.1", port);
            return true;
        }
        catch (SocketException)
        {
            return false;
        }
    }

    public static string UpdateServerPath => Path.Combine(RepositoryRoot, "stubs", "UpdateWebApi", "bin", "Debug", "net10.0", "UpdateWebApi.dll");

    /// <summary>Waits until <paramref name="condition"/> holds (true) or 30 s pass (false).</summary>
    public static bool Eventually(Func<bool> condition)
    {
        var deadline = DateTime.UtcNow.AddSeconds(30);
        while (!condition())
        {
            if (DateTime.UtcNow > deadline)
                return false;
            Thread.Sleep(200);
        }

        return true;
    }

    public static string RepositoryRoot
    {
        get
        {
            var dir = new DirectoryInfo(AppContext.BaseDirectory);
            while (!File.Exists(Path.Combine(dir.FullName, "Welvidex.sln")))
                dir = dir.Parent!;
            return dir.FullName;
        }
    }

    public static string ServicePath => Path.Combine(RepositoryRoot, "007_WelvidexUpdaterService", "src", "bin", "Debug",
        "net10.0-windows", OperatingSystem.IsWindows() ? "Welvidex.Updater.Service.exe" : "Welvidex.Updater.Service");

    public ProcessStartInfo StartInfo(string fileName, params string[] arguments)
    {
        var info = new ProcessStartInfo(fileName) { RedirectStandardOutput = true, RedirectStandardError = true };
        foreach (var argument in arguments)
            info.ArgumentList.Add(argument);
        info.Environment["TMPDIR"] = TempDir;
        info.Environment["HOME"] = Root;
        info.Environment["XDG_DATA_HOME"] = Path.Combine(Root, "data");
        return info;
    }

    /// <summary>Runs the CLI (003) against this service; returns its exit code.</summary>
    public int RunCli(params string[] arguments)
    {
        var cli = Path.Combine(AppContext.BaseDirectory, "Welvidex.Updater.Cli.dll");
        using var process = Process.Start(StartInfo("dotnet", [cli, .. arguments]))!;
        process.WaitForExit(30_000);
        return process.ExitCode;
    }

    /// <summary>Sends one framed message (length prefix as given) and returns the framed answer.</summary>
    public string Send(string json, int? declaredLength = null)
    {
        using var socket = new Socket(AddressFamily.Unix, SocketType.Stream, ProtocolType.Unspecified);
        socket.Connect(new UnixDomainSocketEndPoint(SocketPath));
        using var stream = new NetworkStream(socket);
        var body = Encoding.UTF8.GetBytes(json);
        stream.Write(BitConverter.GetBytes(declaredLength ?? body.Length));
        stream.Write(body);
        var length = new byte[4];
        stream.ReadExactly(length);
        var answer = new byte[BitConverter.ToInt32(length)];
        stream.ReadExactly(answer);
        return Encoding.UTF8.GetString(answer);
    }

    public List<(string Name, string Version)> Products() =>
        Query("SELECT Name, Version FROM Products ORDER BY Name, Version").Select(r => ((string)r[0], (string)r[1])).ToList();

    /// <summary>Rows of a query on the service's database, each as its column values.</summary>
    public List<object[]> Query(string sql)
    {
        using var connection = new SqliteConnection($"Data Source={DatabasePath};Pooling=False");
        connection.Open();
        using var command = connection.CreateCommand();
        command.CommandText = sql;
        using var reader = command.ExecuteReader();
        var rows = new List<object[]>();
        while (reader.Read())
        {
            var row = new object[reader.FieldCount];
            reader.GetValues(row);
            rows.Add(row);
        }

        return rows;
    }

    public void Dispose()
    {
        foreach (var process in new[] { _service, _updateServer })
        {
            if (process is null)
                continue;
            if (!process.HasExited)
                process.Kill(entireProcessTree: true);
            process.WaitForExit(10_000);
            process.Dispose();
        }

        try { Directory.Delete(Root, recursive: true); } catch (IOException) { }
    }
}
