using resourcesGui;
using resourcesGui.Network;

namespace Welvidex.Tests.ResourcesGui;

/// <summary>
/// The floating-server workflow without its message boxes: row validation, duplicates, the
/// per-system managers and the registration passes that Save (test checkout) and force save run.
/// </summary>
public class FloatingServerWorkflowTests
{
    /// <summary>Answers with the id's name, so a test sees which message was asked for.</summary>
    private class IdTranslator : ITranslator
    {
        public string Translate(TranslatableStringIds stringId, string fallbackString = "") => stringId.ToString();
    }

    private record PlainEntry(string Server) : IFloatingServerData
    {
        public string? ExtraData => null;
    }

    private record Entry(string Server, string Port) : PlainEntry(Server), IFloatingServerPortData;

    /// <summary>A repository joined through the library's own adapter; it records every call.</summary>
    private class Repository
    {
        public readonly List<Entry> Servers = new();
        public readonly List<string> Calls = new();
        public Func<string, bool> Accepts = _ => true;

        public FloatingServerRepositoryHelper Create(LicenseSystem type) => new(type,
            () => Servers,
            (string server, string port, bool overwrite, bool test, out string error) =>
            {
                Calls.Add($"register {port}@{server} test={test}");
                error = Accepts(server) ? string.Empty : "refused " + server;
                return error.Length == 0;
            },
            (server, port) => { Calls.Add($"unregister '{server}'"); return true; });
    }

    private static readonly ITranslator Translator = new IdTranslator();

    [Fact]
    public void RowValidation_names_the_field_that_is_wrong()
    {
        var blankPort = new ServerPortData(LicenseSystem.Flex, Translator, "lic01", " ");
        Assert.Equal("InvalidPortNumber", blankPort.ValidityErrors);

        var semicolon = new ServerPortData(LicenseSystem.Flex, Translator, "lic01;lic02", "27000");
        Assert.Equal("InvalidServerAddress", semicolon.ValidityErrors);

        // Only blank input and ';' are refused: a port that is no number passes.
        Assert.True(new ServerPortData(LicenseSystem.Flex, Translator, "lic01", "abc").IsValid);
    }

    [Fact]
    public void EditingAServer_clears_its_connection_error_and_extra_data_and_revalidates()
    {
        var row = new ServerData(LicenseSystem.Cryptlex, Translator, " ", "seat info") { ConnectionError = "refused" };
        Assert.False(row.IsValid);

        row.Server = "  lic01 ";

        Assert.Equal("lic01", row.Server);
        Assert.True(row.IsValid);
        Assert.Null(row.ConnectionError);
        Assert.Null(row.ExtraData);
        Assert.False(row.IsAnyError);
    }

    [Fact]
    public void Factory_gives_Flex_server_and_port_rows_and_a_new_row_only_to_an_empty_list()
    {
        var flex = FloatingServerManagerFactory.Create(new Repository().Create(LicenseSystem.Flex), Translator);
        var cryptlex = FloatingServerManagerFactory.Create(new Repository().Create(LicenseSystem.Cryptlex), Translator);

        Assert.True(flex.CanAddServer);
        flex.AddCommand.Execute(null);
        var added = Assert.IsType<ServerPortData>(Assert.Single(flex.Servers));
        Assert.Equal("27000", added.Port);
        Assert.False(flex.IsValid()); // the server is still to be typed
        Assert.False(flex.CanAddServer);

        cryptlex.AddCommand.Execute(null);
        Assert.IsType<ServerData>(Assert.Single(cryptlex.Servers));
    }

    [Fact]
    public void PortManager_refuses_repository_entries_without_a_port()
    {
        var helper = new FloatingServerRepositoryHelper(LicenseSystem.Flex,
            () => new IFloatingServerData[] { new PlainEntry("lic01") },
            (string s, string p, bool o, bool t, out string e) => { e = ""; return true; }, (s, p) => true);

        Assert.Throws<ArgumentException>(() => FloatingServerManagerFactory.Create(helper, Translator));
    }

    [Fact]
    public void Duplicates_are_the_same_server_and_port_compared_exactly()
    {
        var repository = new Repository();
        repository.Servers.AddRange(new[] { new Entry("lic01", "27000"), new Entry("LIC01", "27000"), new Entry("lic01", "27001") });
        var manager = FloatingServerManagerFactory.Create(repository.Create(LicenseSystem.Flex), Translator);
        Assert.False(manager.IsAnyDuplicate());

        repository.Servers.Add(new Entry("lic01", "27001"));
        manager.Refresh();
        Assert.True(manager.IsAnyDuplicate());
    }

    [Fact]
    public void Workflow_selects_the_list_with_most_servers_and_Cryptlex_on_a_tie()
    {
        var flex = new Repository();
        var cryptlex = new Repository();
        flex.Servers.Add(new Entry("lic01", "27000"));

        var workflow = new FloatingServerWorkflow(Translator, new[] { flex.Create(LicenseSystem.Flex), cryptlex.Create(LicenseSystem.Cryptlex) });
        Assert.Equal(LicenseSystem.Flex, workflow.SelectedFloatingServerManager.LicenseSystem);

        cryptlex.Servers.Add(new Entry("lic02", ""));
        workflow = new FloatingServerWorkflow(Translator, new[] { flex.Create(LicenseSystem.Flex), cryptlex.Create(LicenseSystem.Cryptlex) });
        Assert.Equal(LicenseSystem.Cryptlex, workflow.SelectedFloatingServerManager.LicenseSystem);
    }

    [Fact]
    public void SavePass_rewrites_each_enabled_list_and_marks_the_refused_rows()
    {
        var flex = new Repository();
        flex.Servers.AddRange(new[] { new Entry("bad", "27000"), new Entry("good", "27001") });
        flex.Accepts = server => server != "bad";
        var cryptlex = new Repository();
        cryptlex.Servers.AddRange(new[] { new Entry("bad1", ""), new Entry("bad2", "") });
        cryptlex.Accepts = _ => false;
        // A repository without callbacks is disabled: the workflow leaves it alone.
        var disabled = new FloatingServerRepositoryHelper(LicenseSystem.Qlm);

        var workflow = new FloatingServerWorkflow(Translator, new IFloatingServerRepository[] { flex.Create(LicenseSystem.Flex), cryptlex.Create(LicenseSystem.Cryptlex), disabled });

        Assert.False(workflow.Apply(true, out var errors));
        Assert.Equal(new[] { "unregister ''", "register 27000@bad test=True", "register 27001@good test=True" }, flex.Calls);
        Assert.Equal(new[] { "unregister ''", "register @bad1 test=True", "register @bad2 test=True" }, cryptlex.Calls);
        // The Cryptlex warning comes once, however many Cryptlex rows fail.
        Assert.Equal(new[] { "CryptlexServersMayDisappear" }, errors);
        var flexRows = workflow.FloatingServerManagers.First().Servers.ToList();
        Assert.Equal("refused bad", flexRows[0].ConnectionError);
        Assert.Null(flexRows[1].ConnectionError);

        // Force save registers without the test checkout; a row that now succeeds loses its error.
        flex.Accepts = _ => true;
        cryptlex.Accepts = _ => true;
        flex.Calls.Clear();
        Assert.True(workflow.Apply(false, out errors));
        Assert.Empty(errors);
        Assert.Equal(new[] { "unregister ''", "register 27000@bad test=False", "register 27001@good test=False" }, flex.Calls);
        Assert.Null(flexRows[0].ConnectionError);
    }
}
