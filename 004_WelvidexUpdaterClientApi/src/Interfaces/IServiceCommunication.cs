using System.Threading.Tasks;

namespace Welvidex.Updater.ClientApi.Interfaces
{
    /// <summary>
    /// Transport that carries a request to the Welvidex.Updater service and brings back its response.
    /// </summary>
    internal interface IServiceCommunication
    {
        Task<T> SendRequestAsync<T>(object request) where T : class;
    }
}
