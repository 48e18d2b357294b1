namespace resourcesGui.Network
{
    public static class FloatingServerManagerFactory
    {
        /// <summary>
        /// Flex servers are edited as server and port (a new row gets port 27000); every other
        /// licence system keeps a plain server address. New rows start with an empty server.
        /// </summary>
        public static FloatingServerManager Create(IFloatingServerRepository floatingServerRepository, ITranslator translator)
        {
            var displayName = floatingServerRepository.Type.ToString();
            if (floatingServerRepository.Type == LicenseSystem.Flex)
            {
                return new FloatingServerPortManager(floatingServerRepository, string.Empty, DefaultFlexPort, displayName, translator);
            }
            return new FloatingServerManager(floatingServerRepository, string.Empty, displayName, translator);
        }

        private const string DefaultFlexPort = "27000";
    }
}
