using System.Net;
using DalvoVex.NamedUser;

namespace Welvidex.Tests.NamedUser;

/// <summary>Test server on 127.0.0.1: records each request as "METHOD /path?query body" and answers from a table.</summary>
public sealed class FakeNamedUserServer : IDisposable
{
    public const string Url = "http://127.0.0.1:5410/";
    private readonly HttpListener listener = new();
    private readonly Func<HttpListenerRequest, (int Status, string Body)> answer;
    public List<string> Requests { get; } = new();

    public FakeNamedUserServer(Func<HttpListenerRequest, (int Status, string Body)> answer)
    {
        this.answer = answer;
        listener.Prefixes.Add(Url);
        listener.Start();
        Task.Run(Serve);
    }

    private async Task Serve()
    {
        while (listener.IsListening)
        {
            HttpListenerContext context;
            try { context = await listener.GetContextAsync(); }
            catch { return; }
            string body = new StreamReader(context.Request.InputStream).ReadToEnd();
            lock (Requests) Requests.Add($"{context.Request.HttpMethod} {context.Request.Url!.PathAndQuery} {body}".TrimEnd());
            var (status, reply) = answer(context.Request);
            context.Response.StatusCode = status;
            using (var writer = new StreamWriter(context.Response.OutputStream)) writer.Write(reply);
        }
    }

    public void Dispose() => listener.Close();
}

/// <summary>Token handler of the library's caller: "t1" first, each refresh hands out the next token.</summary>
public sealed class CountingTokens : ITokenHandler
{
    public string Token = "t1";
    public int Refreshes;
    public string GetToken() => Token;
    public bool RefreshToken()
    {
        Refreshes++;
        Token = "t" + (Refreshes + 1);
        return true;
    }
}
