/*
 * Editable view model for one floating-server row. It holds the address, optional extra data,
 * validation errors and the last connection error, and raises change notifications for the flags
 * derived from them. Editing the address trims it, clears the connection error and the extra data,
 * and revalidates. Equality and hashing use the address and extra data and require the exact same
 * runtime type; FloatingServerManager relies on this to find duplicate rows.
 */
using System;
using System.Collections.Generic;

namespace resourcesGui.Network
{
    public class ServerData : DataContextBase, IEquatable<ServerData>
    {
        public LicenseSystem LicenseSystem { get { return licenseSystem; } }

        public bool IsAnyError { get { return !IsValid || IsAnyConnectionError; } }

        /// <summary>
        /// Valid exactly when the last validation produced no messages, because UpdateValidity
        /// stores null in that case.
        /// </summary>
        public bool IsValid { get { return validityErrors == null; } }

        public bool IsAnyConnectionError { get { return !string.IsNullOrEmpty(connectionError); } }

        public string ValidityErrors { get { return validityErrors; } }

        public string ConnectionError { get { return connectionError; } set { connectionError = value; FirePropertyChanged(nameof(ConnectionError)); FirePropertyChanged(nameof(IsAnyConnectionError)); FirePropertyChanged(nameof(IsAnyError)); } }

        /// <summary>
        /// Unlike the constructor, the setter trims: " host " becomes "host". The old connection
        /// error and extra data are cleared so they do not carry over to the new address.
        /// </summary>
        public string Server { get { return server; } set { server = value.Trim(); FirePropertyChanged(nameof(Server)); ConnectionError = null; ExtraData = null; UpdateValidity(); } }

        public bool IsAnyExtraData { get { return !string.IsNullOrEmpty(extraData);} }

        public string ExtraData { get { return extraData; } set { extraData = value; FirePropertyChanged(nameof(ExtraData)); FirePropertyChanged(nameof(IsAnyExtraData)); } }

        public ServerData(LicenseSystem licenseSystem, ITranslator translator, string server, string extraData = null, bool updateValidity = true)
        {
            this.licenseSystem = licenseSystem;
            this.translator = translator;

            this.server = server;
            this.extraData = extraData;

            // Subclasses pass false and validate once their own fields are set, because
            // GetDataErrors is virtual.
            if (updateValidity)
            {
                UpdateValidity(false);
            }
        }

        protected void UpdateValidity(bool firePropertyChanges = true)
        {
            var errors = GetDataErrors();
            // Messages are joined one per line. Example: server "a;b" yields a single
            // invalid-address message, while a ServerPortData with a bad address and a bad port
            // stores two lines.
            validityErrors = errors.Count == 0 ? null : string.Join(Environment.NewLine, errors);
            if (firePropertyChanges)
            {
                FirePropertyChanged(nameof(ValidityErrors));
                FirePropertyChanged(nameof(IsValid));
                FirePropertyChanged(nameof(IsAnyError));
            }
        }

        public virtual string GetFormattedServer()
        {
            return server;
        }

        public virtual ICollection<string> GetDataErrors()
        {
            ICollection<string> messages = new List<string>();

            // Rejects null, empty and whitespace-only addresses, and any address containing ';'.
            if (string.IsNullOrWhiteSpace(server) || server.IndexOfAny(InvalidServerCharacters) >= 0)
            {
                messages.Add(translator.Translate(TranslatableStringIds.InvalidServerAddress, "Invalid Server address."));
            }

            return messages;
        }

        public override int GetHashCode()
        {
            // Example: with both fields null the hash is (17*23)*23 = 8993; otherwise each field's
            // string hash is added at its step.
            int hash = 17;
            unchecked
            {
                hash = hash * 23 + (server?.GetHashCode() ?? 0);
                hash = hash * 23 + (extraData?.GetHashCode() ?? 0);
            }
            return hash;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as ServerData);
        }

        public virtual bool Equals(ServerData other)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            // Rows of different runtime types are never equal, so a ServerData never matches a
            // ServerPortData.
            if (other == null || GetType() != other.GetType())
            {
                return false;
            }
            // This string comparison is ordinal and case-sensitive.
            if(server != other.server)
            {
                return false;
            }
            if(extraData != other.extraData)
            {
                return false;
            }
            return true;
        }

        protected readonly LicenseSystem licenseSystem;
        protected readonly ITranslator translator;

        protected static readonly char[] InvalidServerCharacters = new[] { ';' };

        string server;
        string extraData;

        private string validityErrors;

        private string connectionError;
    }
}
