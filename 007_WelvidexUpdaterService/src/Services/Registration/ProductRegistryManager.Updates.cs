using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Service.Services.Registration;

internal partial class ProductRegistryManager
{
    /// <summary>
    /// Saves a changed registration (check dates) over the stored one of the same product and version.
    /// </summary>
    public async Task UpdateProductRegistrationAsync(ProductRegistration registration)
    {
        await Task.Run(() => _storageProvider.UpdateVersion(registration.Name, registration.Version, registration));
    }
}
