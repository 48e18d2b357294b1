using System.Diagnostics;
using System.Text;
using DalvoVex.GAC;

namespace WelbeRa;

/// <summary>
/// The watcher's side of the named-user service: its URIs and process id (found by the subprocess), the sync of
/// the Welvidex processes that use it, and whether a process still runs.
/// </summary>
internal class NamedUserServiceClient
{
    public static NamedUserServiceClient Client { get; private set; }

    private Watcher watcher;

    public string OdbcNamedUserUri { get; set; }
    public string NamedUserUri { get; set; }
    public string NamedUserProcessId { get; set; }

    public static void Reset()
    {
        Client = new NamedUserServiceClient();
    }

    public void Init(Watcher watcher)
    {
        this.watcher = watcher;
    }

    /// <summary>
    /// Tells the named-user service which Welvidex processes still run, so it frees the named-user sessions of
    /// those that ended. When the service's process has gone, the watcher looks it up again first.
    /// </summary>
    public bool SynchNamedUser(string[] processIds)
    {
        if (!int.TryParse(NamedUserProcessId, out int serviceProcessId) || !IsRunning(serviceProcessId))
        {
            if (!watcher.Init(false))
                return false;
        }

        try
        {
            using var http = new HttpClient();
            using var content = new StringContent(JsonUtility.Serialize(new { processId = NamedUserProcessId, processIds }), Encoding.UTF8, "application/json");
            return http.PostAsync(NamedUserUri.TrimEnd('/') + "/sync", content).Result.IsSuccessStatusCode;
        }
        catch
        {
            return false;
        }
    }

    public bool IsRunning(int processId)
    {
        try
        {
            using Process process = Process.GetProcessById(processId);
            return !process.HasExited;
        }
        catch (ArgumentException)
        {
            return false;
        }
    }
}
