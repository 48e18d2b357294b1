/*
 * Server row that adds a port. The port is validated by the same character rule as the address,
 * included in equality and hashing, and formatted as port@server. Editing the port trims it,
 * clears the connection error and extra data, and revalidates.
 */
using System;
using System.Collections.Generic;

namespace resourcesGui.Network
{
    public class ServerPortData : ServerData
    {
        public string Port { get { return port; } set { port = value.Trim(); FirePropertyChanged(nameof(Port)); ConnectionError = null; ExtraData = null; UpdateValidity(); } }     

        public ServerPortData(LicenseSystem licenseSystem, ITranslator translator, string server, string port, string extraData = null)
            : base(licenseSystem, translator, server, extraData, false)
        {
           // The base constructor skipped validation because the port was still null at that
           // point; validating here sees both fields.
           this.port = port;
           UpdateValidity(true);
        }

        public override string GetFormattedServer()
        {
            // Example: port "27000" and server "host" give "27000@host".
            return Port + "@" + Server;
        }

        public override ICollection<string> GetDataErrors()
        {
            var errorMessages = base.GetDataErrors();

            if (string.IsNullOrWhiteSpace(port) || port.IndexOfAny(InvalidServerCharacters) >= 0)
            {
                errorMessages.Add(translator.Translate(TranslatableStringIds.InvalidPortNumber, "Invalid Port number."));
            }

            return errorMessages;
        }

        public override int GetHashCode()
        {
            int hash = base.GetHashCode();
            unchecked
            {
                // Example: with all three fields null the base gives 8993, and this step gives
                // 8993*23 = 206839.
                hash = hash * 23 + (port?.GetHashCode() ?? 0);
            }
            return hash;
        }

        public override bool Equals(ServerData other)
        {
            var serverPortData = other as ServerPortData;
            if(serverPortData == null)
            {
                return false;
            }
            if(port != serverPortData.port)
            {
                return false;
            }
            return base.Equals(other);
        }

        string port;
    }
}
