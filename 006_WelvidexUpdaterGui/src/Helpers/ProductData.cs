using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Gui.Helpers;

/// <summary>
/// Facts about a registered product that the pages show.
/// </summary>
internal static class ProductData
{
    public static bool IsComponent(ProductRegistration? product) => product?.IsComponent == true;
}

/// <summary>
/// The updater's own registration.
/// </summary>
internal static class UpdaterService
{
    public const string PRODUCT_NAME = UpdaterConstants.SELF_UPDATER_COMPONENT_NAME;
}
