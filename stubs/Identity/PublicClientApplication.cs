// Stand-in for Microsoft.Identity.Client (MSAL.NET) signing in against an Azure AD B2C tenant:
// only the members BraviVan's AuthService and MyAuthenticationStateProvider call. The interactive
// sign-in signs in the one user the host names, without a prompt, and issues an unsigned JWT
// access token: base64url({"alg":"none","typ":"JWT"}) + "." + base64url({"name","emails","oid","exp"}) + "."
// which the data API stand-in (stubs/DataApi) reads. Accounts are kept in memory.
namespace Microsoft.Identity.Client {

    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Security.Claims;
    using System.Text;
    using System.Text.Json;
    using System.Threading;
    using System.Threading.Tasks;

    public interface IAccount {
        string Username { get; }
    }

    public interface IPublicClientApplication {
        AcquireTokenInteractiveParameterBuilder AcquireTokenInteractive(IEnumerable<string> scopes);
        AcquireTokenSilentParameterBuilder AcquireTokenSilent(IEnumerable<string> scopes, IAccount account);
        Task<IEnumerable<IAccount>> GetAccountsAsync();
        Task<IEnumerable<IAccount>> GetAccountsAsync(string userFlow);
        Task RemoveAsync(IAccount account);
    }

    public class MsalUiRequiredException : Exception {
        public MsalUiRequiredException(string errorCode, string errorMessage) : base(errorMessage) {
            ErrorCode = errorCode;
        }
        public string ErrorCode { get; }
    }

    public class AuthenticationResult {
        public string AccessToken { get; init; }
        public DateTimeOffset ExpiresOn { get; init; }
        public string UniqueId { get; init; }
        public ClaimsPrincipal ClaimsPrincipal { get; init; }
    }

    public class AcquireTokenInteractiveParameterBuilder {
        private readonly PublicClientApplication app;
        internal AcquireTokenInteractiveParameterBuilder(PublicClientApplication app) => this.app = app;

        // There is no web view here at all; the choice is accepted and has no effect.
        public AcquireTokenInteractiveParameterBuilder WithUseEmbeddedWebView(bool useEmbeddedWebView) => this;

        public Task<AuthenticationResult> ExecuteAsync(CancellationToken cancellationToken) {
            cancellationToken.ThrowIfCancellationRequested();
            var account = new Account(app.Email);
            lock (app.Accounts) {
                if (!app.Accounts.Any(a => a.Username == account.Username)) {
                    app.Accounts.Add(account);
                }
            }
            return Task.FromResult(app.Issue(account));
        }
    }

    public class AcquireTokenSilentParameterBuilder {
        private readonly PublicClientApplication app;
        private readonly IAccount account;
        internal AcquireTokenSilentParameterBuilder(PublicClientApplication app, IAccount account) {
            this.app = app;
            this.account = account;
        }

        /// <summary>A signed-in account gets a fresh token; a removed or unknown one must sign in again.</summary>
        public Task<AuthenticationResult> ExecuteAsync(CancellationToken cancellationToken) {
            cancellationToken.ThrowIfCancellationRequested();
            lock (app.Accounts) {
                if (account == null || !app.Accounts.Any(a => a.Username == account.Username)) {
                    throw new MsalUiRequiredException("user_null", "No account is signed in; sign in interactively.");
                }
            }
            return Task.FromResult(app.Issue(account));
        }
    }

    /// <summary>
    /// Signs in the user given here (name, e-mail, object id), with tokens valid for tokenLifetime.
    /// </summary>
    public class PublicClientApplication : IPublicClientApplication {
        internal readonly List<IAccount> Accounts = new();
        internal string Email { get; }
        private readonly string userName;
        private readonly string oid;
        private readonly TimeSpan tokenLifetime;

        public PublicClientApplication(string userName, string email, string oid, TimeSpan tokenLifetime) {
            this.userName = userName;
            Email = email;
            this.oid = oid;
            this.tokenLifetime = tokenLifetime;
        }

        public AcquireTokenInteractiveParameterBuilder AcquireTokenInteractive(IEnumerable<string> scopes) => new(this);

        public AcquireTokenSilentParameterBuilder AcquireTokenSilent(IEnumerable<string> scopes, IAccount account) => new(this, account);

        public Task<IEnumerable<IAccount>> GetAccountsAsync() {
            lock (Accounts) {
                return Task.FromResult<IEnumerable<IAccount>>(Accounts.ToList());
            }
        }

        // One user flow is all there is, so every account belongs to it.
        public Task<IEnumerable<IAccount>> GetAccountsAsync(string userFlow) => GetAccountsAsync();

        public Task RemoveAsync(IAccount account) {
            lock (Accounts) {
                Accounts.RemoveAll(a => a.Username == account?.Username);
            }
            return Task.CompletedTask;
        }

        internal AuthenticationResult Issue(IAccount account) {
            // Whole seconds, so ExpiresOn and the token's exp agree.
            var expires = DateTimeOffset.FromUnixTimeSeconds(DateTimeOffset.UtcNow.Add(tokenLifetime).ToUnixTimeSeconds());
            var payload = new Dictionary<string, object> {
                ["name"] = userName,
                ["emails"] = new[] { Email },
                ["oid"] = oid,
                ["exp"] = expires.ToUnixTimeSeconds()
            };
            var token = Base64Url("{\"alg\":\"none\",\"typ\":\"JWT\"}") + "." + Base64Url(JsonSerializer.Serialize(payload)) + ".";
            var identity = new ClaimsIdentity(new[] {
                new Claim("name", userName),
                new Claim("emails", Email),
                new Claim("oid", oid)
            }, "StandIn");
            return new AuthenticationResult {
                AccessToken = token,
                ExpiresOn = expires,
                UniqueId = oid,
                ClaimsPrincipal = new ClaimsPrincipal(identity)
            };
        }

        private static string Base64Url(string text) =>
            Convert.ToBase64String(Encoding.UTF8.GetBytes(text)).TrimEnd('=').Replace('+', '-').Replace('/', '_');
    }

    internal class Account : IAccount {
        public Account(string username) => Username = username;
        public string Username { get; }
    }
}
