/*
 * Contract that builds a home page's data context from a navigator data context.
 */
namespace resourcesGui.Navigator
{
    public interface INavigatorHomePageGenerator
    {
        NavigatorPageDataContext GenerateHomePage(NavigatorDataContext navigatorDataContext);
    }
}
