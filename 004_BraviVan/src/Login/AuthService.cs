/*
 * Wraps an MSAL public client application for sign-in, silent token renewal and logout.
 * AcquireTokenSilent returns null both when no account is cached and when MSAL says user
 * interaction is needed. A caller can treat null as a cue to call SignInInteractively. LogoutAsync
 * removes every account the client has cached.
 */
namespace BraviVan.Login {

    using Microsoft.Identity.Client;
    using System;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;

    public class AuthService {
        private readonly IPublicClientApplication authenticationClient;
        private readonly string SignInPolicy;
        private readonly string[] Scopes;

        public AuthService(IPublicClientApplication authenticationClient,string signInPolicy,string [] scopes) {
            this.authenticationClient = authenticationClient;
            this.SignInPolicy = signInPolicy;
            this.Scopes = scopes;
        }

        public Task <AuthenticationResult> SignInInteractively(CancellationToken cancellationToken) {
            // Turning off the embedded web view makes the interactive sign-in run in the system
            // browser.
            return this.authenticationClient.AcquireTokenInteractive(Scopes).WithUseEmbeddedWebView(false).ExecuteAsync(cancellationToken);
        }

        public async Task<AuthenticationResult> AcquireTokenSilent(CancellationToken cancellationToken) {
            try {
                // Use the first account (if only one) as our ignored login hint)
                var account = (await this.authenticationClient.GetAccountsAsync(this.SignInPolicy)).FirstOrDefault();
                // A null result, rather than an exception, means no cached account was found for
                // the sign-in policy.
                if (account== null) {
                    return null;
                }
                return await this.authenticationClient
                    .AcquireTokenSilent(Scopes, account).ExecuteAsync(cancellationToken);
            } catch (MsalUiRequiredException) {
                // This is system reply when the token is no longer valid, for example, user must sign in again                
                return null;
            }
        }
             

        public async Task LogoutAsync() {
            // No policy is passed here, so accounts from every policy are removed, not only those
            // that AcquireTokenSilent looks up.
            var accounts = await this.authenticationClient.GetAccountsAsync();
            foreach (var dt in accounts) {
                await this.authenticationClient.RemoveAsync(dt);
            }
        }
    }
}
