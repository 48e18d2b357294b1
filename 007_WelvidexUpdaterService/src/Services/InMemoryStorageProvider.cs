using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Fournisseur de stockage en mémoire des produits enregistrés.
/// </summary>
internal class InMemoryStorageProvider : IProductStorageProvider
{
    private readonly List<ProductRegistration> _registrations = [];
    private readonly List<DownloadStateInfo> _downloadStates = [];
    private readonly object _lock = new();

    /// <summary>
    /// Enregistre un produit dans la liste en mémoire, en remplaçant un enregistrement existant de même nom et de même version.
    /// </summary>
    /// <param name="registration">Les informations d'enregistrement du produit.</param>
    public void Store(ProductRegistration registration)
    {
        lock (_lock)
        {
            _registrations.RemoveAll(r => string.Equals(r.Name, registration.Name, StringComparison.OrdinalIgnoreCase) && r.Version == registration.Version);
            _registrations.Add(registration.Clone());
        }
    }

    /// <summary>
    /// Met à jour la version d'un produit en mémoire.
    /// </summary>
    /// <param name="productName">Le nom du produit à mettre à jour.</param>
    /// <param name="oldVersion">La version actuelle du produit.</param>
    /// <param name="newRegistration">Les nouvelles informations d'enregistrement avec la version mise à jour.</param>
    /// <remarks>
    /// Si le produit n'est pas trouvé, aucune action n'est effectuée.
    /// </remarks>
    public void UpdateVersion(string productName, PartialVersion oldVersion, ProductRegistration newRegistration)
    {
        lock (_lock)
        {
            var index = _registrations.FindIndex(r =>
                string.Equals(r.Name, productName, StringComparison.OrdinalIgnoreCase) &&
                r.Version.CompareTo(oldVersion) == 0);

            if (index >= 0)
            {
                _registrations[index] = newRegistration.Clone();
            }
        }
    }

    /// <summary>
    /// Supprime un produit de la liste en mémoire.
    /// </summary>
    /// <param name="productName">Le nom du produit à supprimer.</param>
    /// <param name="version">La version du produit à supprimer.</param>
    public void Remove(string productName, PartialVersion version)
    {
        lock (_lock)
        {
            _registrations.RemoveAll(r =>
                string.Equals(r.Name, productName, StringComparison.OrdinalIgnoreCase) &&
                r.Version.CompareTo(version) == 0);
        }
    }

    /// <summary>
    /// Récupère tous les produits enregistrés en mémoire.
    /// </summary>
    /// <returns>Une copie de la liste des produits enregistrés.</returns>
    public IEnumerable<ProductRegistration> GetAll()
    {
        lock (_lock)
        {
            return [.. _registrations.Select(r => r.Clone())];
        }
    }

    /// <summary>
    /// Récupère tous les produits enregistrés de manière asynchrone depuis la mémoire.
    /// </summary>
    /// <returns>Une tâche représentant l'opération asynchrone.
    /// La tâche contient une énumération clonée des produits enregistrés.</returns>
    public Task<IEnumerable<ProductRegistration>> GetAllProductsAsync()
    {
        return Task.FromResult(GetAll());
    }

    /// <summary>
    /// Récupère tous les états de téléchargement en mémoire (aucun état persisté en mode in-memory).
    /// </summary>
    /// <returns>Une tâche contenant une énumération vide d'états de téléchargement.</returns>
    public Task<IEnumerable<DownloadStateInfo>> GetAllDownloadStatesAsync()
    {
        lock (_lock)
        {
            return Task.FromResult<IEnumerable<DownloadStateInfo>>(_downloadStates.ToList());
        }
    }
}
