using System.Windows.Controls;

namespace Welvidex.Updater.Gui.Pages;

/// <summary>
/// View of the manager home page; its data context is a ManagerHomePageViewModel.
/// </summary>
internal partial class ManagerHomePage : UserControl
{
    public ManagerHomePage()
    {
        InitializeComponent();
    }
}
