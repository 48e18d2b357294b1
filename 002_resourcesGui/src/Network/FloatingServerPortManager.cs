/*
 * Server manager whose rows carry a port: both new rows and loaded entries become ServerPortData.
 * Loaded entries must implement IFloatingServerPortData, or Create throws. Because the base
 * constructor loads the repository through this override, such a failure aborts construction.
 */
namespace resourcesGui.Network
{
    public class FloatingServerPortManager : FloatingServerManager
    {
        public FloatingServerPortManager(IFloatingServerRepository floatingServerRepository, string defaultServer, string defaultPort,
                                         string displayName, ITranslator translator)
            : base(floatingServerRepository, defaultServer, displayName, translator)
        {
            // Assigned after the base constructor runs. Only the parameterless Create reads it,
            // and the base constructor does not call that overload.
            this.defaultPort = defaultPort;
        }

        protected override ServerData Create() {
            return new ServerPortData(LicenseSystem, translator, defaultServer, defaultPort);
        }

        public override ServerData Create(IFloatingServerData floatingServerData)
        {
            var floatingServerPortData = floatingServerData as IFloatingServerPortData;
            if(floatingServerPortData == null)
            {
                throw new System.ArgumentException("Parameter value must implement IFloatingServerPortData", nameof(floatingServerData));
            }
            return new ServerPortData(LicenseSystem, translator, floatingServerData.Server, floatingServerPortData.Port, floatingServerData.ExtraData);
        }

        protected readonly string defaultPort;
    }
}
