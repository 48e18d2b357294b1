/*
 * Builds the named-user B2C authenticator by creating and configuring the inherited client app,
 * then requesting only the one given scope.
 */
using System.Net.Http;
using System.Security.Claims;
using Microsoft.Identity.Client;

// ReSharper disable once CheckNamespace
namespace DalvoVex.NamedUser
{
    public class NamedUserB2CAuthenticator: B2CAuthenticator
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public NamedUserB2CAuthenticator(string clientId, string policy, string resetPasswordPolicy, string scope)
        {
            clientApp = ClientAppFactory.Create(clientId, policy);
            // Configure works on the app just created, so it must follow Create.
            ClientAppConfigurer.Configure(clientApp, resetPasswordPolicy);

            scopes = new[] { scope };
        }
    }
}
