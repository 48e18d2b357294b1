using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.Identity.Client;

namespace DalvoVex.NamedUser
{
    /// <summary>
    /// Azure AD B2C sign-in through MSAL: interactive, silent (from the user's token cache) and sign-out.
    /// A subclass fills clientApp and scopes.
    /// </summary>
    public class B2CAuthenticator
    {
        private const string Tenant = "welvidex";
        private const string RedirectUri = "http://localhost";
        // B2C answers this error when the user picks "Forgot your password?" on the sign-in page.
        private const string PasswordResetRequested = "AADB2C90118";

        protected IPublicClientApplication clientApp;
        protected string[] scopes;
        private string resetPasswordAuthority;

        public IPublicClientApplication App => clientApp;

        protected IPublicClientApplication ConfigureAuth(string clientId, string policy)
        {
            IPublicClientApplication app = PublicClientApplicationBuilder.Create(clientId)
                .WithB2CAuthority(Authority(policy))
                .WithRedirectUri(RedirectUri)
                .Build();

            string cacheFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Welvidex", "Licensing");
            Directory.CreateDirectory(cacheFolder);
            new TokenCacheHelper(clientId, Path.Combine(cacheFolder, clientId + ".msalcache.bin3")).Bind(app.UserTokenCache);
            return app;
        }

        protected void SetPolicy(IPublicClientApplication app, string resetPasswordPolicy)
        {
            resetPasswordAuthority = Authority(resetPasswordPolicy);
        }

        public async Task<(string umn, string accessToken, AuthenticationResult authResult, DateTimeOffset expiresOn, string error)> AuthenticateAsync()
        {
            try
            {
                IAccount account = (await clientApp.GetAccountsAsync()).FirstOrDefault();
                AuthenticationResult result;
                try
                {
                    result = await clientApp.AcquireTokenInteractive(scopes).WithAccount(account).WithPrompt(Prompt.SelectAccount).ExecuteAsync();
                }
                catch (MsalServiceException ex) when (ex.Message.Contains(PasswordResetRequested))
                {
                    result = await clientApp.AcquireTokenInteractive(scopes).WithB2CAuthority(resetPasswordAuthority).ExecuteAsync();
                }
                return (result.Account?.Username, result.AccessToken, result, result.ExpiresOn, string.Empty);
            }
            catch (Exception ex)
            {
                return (string.Empty, string.Empty, null, DateTimeOffset.MinValue, ex.Message);
            }
        }

        public async Task<(string umn, string authResult, DateTimeOffset expiresOn, string error)> SilentlyAuthenticateAsync()
        {
            try
            {
                IAccount account = (await clientApp.GetAccountsAsync()).FirstOrDefault();
                AuthenticationResult result = await clientApp.AcquireTokenSilent(scopes, account).ExecuteAsync();
                return (result.Account?.Username, result.AccessToken, result.ExpiresOn, string.Empty);
            }
            catch (Exception ex)
            {
                return (string.Empty, string.Empty, DateTimeOffset.MinValue, ex.Message);
            }
        }

        public async Task<bool> ClearAuthenticationAsync()
        {
            try
            {
                foreach (IAccount account in await clientApp.GetAccountsAsync())
                    await clientApp.RemoveAsync(account);
                return true;
            }
            catch
            {
                return false;
            }
        }

        private static string Authority(string policy)
        {
            return $"https://{Tenant}.b2clogin.com/tfp/{Tenant}.onmicrosoft.com/{policy}";
        }
    }
}
