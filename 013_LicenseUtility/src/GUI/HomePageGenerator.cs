/*
 * Gives the navigator its home page by constructing a HomePageControl and returning the
 * HomePageDataContext that the control's constructor assigned as its DataContext.
 */
using resourcesGui.Navigator;
using System.Windows;
using System.Windows.Controls;

namespace LicenseUtility.GUI
{
  public class HomePageGenerator : INavigatorHomePageGenerator
  {
    public NavigatorPageDataContext GenerateHomePage(resourcesGui.Navigator.NavigatorDataContext navigatorDataContext)
    {
      HomePageControl homePageControl = new HomePageControl(navigatorDataContext);

      return homePageControl.DataContext as HomePageDataContext;
    }
  }

}
