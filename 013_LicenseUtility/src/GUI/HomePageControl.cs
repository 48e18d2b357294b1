/*
 * The home page view loads its markup, binds to a new HomePageDataContext and then stores itself
 * in a static field, so Current returns the most recently constructed instance, or null before any
 * exists.
 */
using System.Windows;
using System.Windows.Controls;
using resourcesGui;
using resourcesGui.Navigator;
using Welvidex.Protection.Managed;

namespace LicenseUtility.GUI
{
  /// <summary>
  /// Interaction logic for HomePageControl.xaml
  /// </summary>
  public partial class HomePageControl : UserControl
  {
    public static HomePageControl Current
    {
      get
      {
        return current;
      }
    }
    public HomePageControl(NavigatorDataContext navigatorDataContext)
    {
      InitializeComponent();
      
      DataContext = new HomePageDataContext(navigatorDataContext, this);

      current = this;
    }

    private static HomePageControl current;
  }
}
