namespace DalvoVex.NamedUser
{
    public class NamedUserB2CAuthenticator : B2CAuthenticator { 

        /// <summary>
        /// Initializes a new instance of the <see cref="NamedUserB2CAuthenticator"/> class.
        /// </summary>
        /// <param name="clientId">Application (client) Id.</param>
        /// <param name="policy">B2C sign-in policy.</param>
        public NamedUserB2CAuthenticator(
            string clientId, 
            string policy, 
            string resetPasswordPolicy, 
            string scope ) : base()
        {
            // The client must be built before SetPolicy uses it, so keep this order.
            clientApp = ConfigureAuth(clientId, policy);
            SetPolicy(clientApp, resetPasswordPolicy);
            // Only one scope is ever requested.
            scopes = new string[] { scope };
        }
    }    
}
