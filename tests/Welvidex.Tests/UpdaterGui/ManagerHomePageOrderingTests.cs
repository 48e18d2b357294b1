using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Gui.Helpers;
using Welvidex.Updater.Gui.ViewModels;

namespace Welvidex.Tests.UpdaterGui;

/// <summary>
/// The manager page's ordering rules (plain code of ManagerHomePageViewModel, no WPF object created).
/// </summary>
public class ManagerHomePageOrderingTests
{
    [Fact]
    public void Downloads_put_the_updater_first_then_waiting_rows_then_applications_before_components_by_name()
    {
        DownloadStateDisplay Row(string product, string name, DownloadState state, bool component = false) =>
            new() { ProductName = product, DisplayName = name, State = state, IsComponent = component };

        var rows = new[]
        {
            Row("b", "beta", DownloadState.Downloading),
            Row("c", "Charlie", DownloadState.AvailableUpdate, component: true),
            Row("a", "alpha", DownloadState.AvailableUpdate),
            Row("z", "Zulu", DownloadState.AvailableUpdate),
            Row(UpdaterService.PRODUCT_NAME, "Updater", DownloadState.Verified),
            Row("d", "delta", DownloadState.Downloaded),
        };

        var order = ManagerHomePageViewModel.OrderDownloads(rows).Select(r => r.ProductName);

        Assert.Equal([UpdaterService.PRODUCT_NAME, "a", "z", "c", "b", "d"], order);
    }

    [Fact]
    public void Registered_products_list_applications_then_the_updater_then_components()
    {
        ProductRegistrationDisplay Row(string product, string name, bool component = false) =>
            new() { Name = product, DisplayName = name, IsComponent = component };

        var rows = new[]
        {
            Row("comp", "A component", component: true),
            Row(UpdaterService.PRODUCT_NAME, "Aaa updater"),
            Row("app2", "Zeta"),
            Row("app1", "Beta"),
        };

        var order = ManagerHomePageViewModel.OrderRegisteredProducts(rows).Select(r => r.Name);

        Assert.Equal(["app1", "app2", UpdaterService.PRODUCT_NAME, "comp"], order);
    }
}
