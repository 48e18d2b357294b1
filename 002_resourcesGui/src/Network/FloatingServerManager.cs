/*
 * View model for the floating servers of one license system: it loads the repository's entries
 * into an observable list of ServerData rows and lets the user add or delete rows through
 * commands. Adding and deleting only edit the in-memory list; FloatingServerWorkflow later
 * registers the list's rows with the repository. Validation and duplicate checks run over the
 * list, and Refresh reloads it from the repository and drops unsaved edits.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace resourcesGui.Network
{
    public class FloatingServerManager : DataContextBase
    {
        public IFloatingServerRepository FloatingServerRepository { get { return floatingServerRepository; } }

        /// <summary>
        /// A repository that cannot be toggled counts as enabled.
        /// </summary>
        public bool IsEnabled { get { return (floatingServerRepository as IToggleableFloatingServerRepository)?.IsEnabled ?? true; } }
        public LicenseSystem LicenseSystem { get { return floatingServerRepository.Type; } }
        public string DisplayName { get { return displayName; } }
        public ICollection<ServerData> Servers { get { return servers; } }
        /// <summary>
        /// Notified after each add, delete and refresh, because it depends on the row count.
        /// </summary>
        public bool CanAddServer { get { return servers.Count == 0; } }

        public ICommand AddCommand { get; }
        public ICommand DeleteCommand { get; }

        public FloatingServerManager(IFloatingServerRepository floatingServerRepository, string defaultServer, string displayName, ITranslator translator)
        {
            this.floatingServerRepository = floatingServerRepository;
            this.defaultServer = defaultServer;
            this.translator = translator;
            this.displayName = displayName;

            // The method group binds to the one-argument Create overload; because that overload is
            // virtual, a subclass override runs here, during base construction.
            servers = new ObservableCollection<ServerData>(floatingServerRepository.GetFloatingServers().Select(Create));

            AddCommand = new MVVMCommand(parameter => {
                servers.Add(Create());
                FirePropertyChanged(nameof(CanAddServer));
            });

            DeleteCommand = new MVVMCommand((parameter) => {
                // Ignores a command parameter that is not a ServerData row.
                if (!(parameter is ServerData dataToRemove)) {
                    return;
                }

                var server = dataToRemove.Server;
                // Plain ServerData rows have no port, so the in-use check receives a null port for
                // them.
                var port = (dataToRemove as ServerPortData)?.Port;

                // While the repository reports the server as in use, deletion is refused with a
                // warning and the row stays in the list.
                if (floatingServerRepository.IsServerInUse(server, port))
                {
                    var message = translator.Translate(TranslatableStringIds.DeleteServerWarning, "A seat from this server is still in use. Please close the application(s) before attempting to remove the server. This operation was aborted.");
                    var title = translator.Translate(TranslatableStringIds.Warning, "Warning");
                    MessageBox.Show(message, title, MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }

                servers.Remove(dataToRemove);
                FirePropertyChanged(nameof(CanAddServer));
            });
        }

        /// <summary>
        /// Rows the user adds start with the default server address.
        /// </summary>
        protected virtual ServerData Create()
        {
            return new ServerData(LicenseSystem, translator, defaultServer);
        }

        public virtual ServerData Create(IFloatingServerData floatingServerData)
        {
            return new ServerData(LicenseSystem, translator, floatingServerData.Server, floatingServerData.ExtraData);
        }

        public bool IsValid()
        {
            // Returns true for an empty list.
            return servers.All(x => x.IsValid);
        }

        public bool IsAnyDuplicate()
        {
            // Compares every row with each later row using ServerData.Equals, which is
            // case-sensitive and type-aware; example: rows "host" and "host" match, while "Host"
            // and "host" do not.
            for (int i = 0; i < servers.Count; i++)
            {
                for (int j = i + 1; j < servers.Count; j++)
                {
                    if (servers[i].Equals(servers[j]))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public void Refresh()
        {
            // Clearing first discards unsaved rows and their connection errors.
            servers.Clear();
            floatingServerRepository.GetFloatingServers().Select(Create).ToList().ForEach(x => servers.Add(x));
            FirePropertyChanged(nameof(CanAddServer));
        }

        protected readonly IFloatingServerRepository floatingServerRepository;
        protected readonly string defaultServer;
        protected readonly ITranslator translator;
        private readonly string displayName;
        private readonly ObservableCollection<ServerData> servers;
    }
}
