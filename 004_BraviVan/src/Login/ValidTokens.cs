/*
 * Keeps the signed-in user's session in one static UserToken shared by every caller in the
 * process. ObtainToken builds that token from the authentication state's claims the first time it
 * is needed, or after a different oid appears, and attaches a per-browser local id kept in
 * localStorage. It also reloads the access token from the stored user info file whenever the
 * cached one has expired. APIAuthorization then logs in to the API once and creates a
 * WorkerHubCache. That cache drops worker requests older than the latest seen for the same id and
 * remembers which requests a screen is waiting on.
 */
namespace BraviVan.Login {

    using BraviVan.API;
    using PridaTra;
    using BraviVan.Models;
    using Microsoft.AspNetCore.Components.Authorization;
    using Microsoft.JSInterop;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Security.Claims;
    using System.Threading.Tasks;

    public class UserToken {
        public static UserToken Create(AuthenticationState state) {
            if (state==null) {
                throw new ArgumentNullException(nameof(state));
            }
            // A missing "emails" claim stops creation with a MyException.
            var em = state.User.Claims.Where(e => e.Type == "emails").Select(e => e.Value).FirstOrDefault() ?? throw new MyException("Email is missing");
            em=em.Replace("]", "").Replace("[", "").Replace("\"", string.Empty);
            return new UserToken() {
                UserName = state.User.Identity.Name,
                UserAzureId = ValidTokens.GetOid(state),
                Email = em
            };
        }

        private string accessToken;
        private string _LocalId;

        public string UserAzureId { get; set; }

        public string UserName { get; set; }

        public string Email { get; set; }

        public string AccessToken {
            get {
                // The getter clears the token once ValidTo has passed, and ObtainToken reads that
                // null as the cue to reload. ValidTo defaults to DateTimeOffset.MinValue, so a
                // token set without a ValidTo always reads back as null.
                if (this.ValidTo <= DateTimeOffset.Now) {
                    accessToken = null;
                }
                return accessToken;
            }
            set => accessToken = value;
        }

        public DateTimeOffset ValidTo { get; set; }

        /// <summary>
        /// DB user returned by the API
        /// </summary>
        public ApiUser CurrentUser { get; set; }

        /// <summary>
        /// Once CurrentUser is loaded, its LocalId wins. The setter only stores the fallback, so a
        /// value set after login to the API is not returned.
        /// </summary>
        public string LocalId { get => (CurrentUser == null ? _LocalId : CurrentUser.LocalId); set => _LocalId = value; }

        public WorkerHubCache WorkerCache { get; set; }

    }

    public class ValidTokens {
        /// <summary>
        /// A single static token, so every user of this class in the process sees the same session.
        /// </summary>
        static UserToken _Token;
        public static UserToken GetToken(AuthenticationState state) {
            if (state == null) {
                throw new ArgumentNullException(nameof(state));
            }
            // An unauthenticated state gives a null oid, which also drops a cached token that has
            // an id.
            var oid = GetOid(state);
            if (_Token != null) {
                // A token that belongs to a different oid, for example after another user signs
                // in, is discarded and null is returned.
                if (_Token.UserAzureId != oid) {
                    _Token = null;
                }
            }
            return _Token;
        }

        public static async Task<UserToken> ObtainToken(AuthenticationState state, IJSRuntime JSRun) {
            if (state == null) {
                throw new ArgumentNullException(nameof(state));
            }
            if (JSRun == null) {
                throw new ArgumentNullException(nameof(JSRun));
            }
            // Called only to clear a token held for a different user; its return value is not
            // needed because _Token is read directly.
            GetToken(state);
            // The local id is fetched once per new token and kept for that token's lifetime.
            if (ValidTokens._Token == null) {
                ValidTokens._Token = UserToken.Create(state);
                var lo = await GetLocId(JSRun);
                _Token.LocalId = lo;
            }
            // This covers both a newly created token and one whose AccessToken getter cleared it
            // on expiry.
            if (ValidTokens._Token.AccessToken == null) {
                var tf = MyAuthenticationStateProvider.UserInfoFile.Read();
                // Read returns null when the file is missing or expired. Together with a missing
                // expiry, this returns null, meaning no usable token exists and the user must sign
                // in again.
                if (tf == null || tf.ExpiresOn == null) {
                    return null;
                }
                ValidTokens._Token.AccessToken = tf.Token;
                ValidTokens._Token.ValidTo = (DateTimeOffset)tf.ExpiresOn;
            }
            return ValidTokens._Token;
        }

        /// <summary>
        /// Must run after ObtainToken has set _Token. Because of the ??= assignments, the API login
        /// and the cache creation each happen once per token.
        /// </summary>
        public async static Task APIAuthorization() {
            if (ValidTokens._Token.AccessToken != null) {
                ValidTokens._Token.CurrentUser ??=
                    await DataSource.LoginToAPI(ValidTokens._Token);
                // The cache starts from the request count that the API user object reports.
                ValidTokens._Token.WorkerCache ??= new WorkerHubCache(ValidTokens._Token.CurrentUser.UserRequestCount);
            }
        }

        /// <summary>
        /// Returns null for an anonymous user, and throws when an authenticated user has no oid
        /// claim.
        /// </summary>
        public static string GetOid(AuthenticationState state) {
            if (state.User.Identity.IsAuthenticated) {
                var ss = state.User.FindFirst("oid");
                if (ss != null) {
                    return ss.Value;
                }
                throw new Exception("OID is missing");
            }
            return null;
        }


        public static async Task<string> GetLocId(IJSRuntime JSRuntime) {
            var cli = await GetLocalStorageItem(JSRuntime, "local_id");
            // An empty or missing value gets a new GUID. It is saved back so the same browser
            // keeps the same id on later calls.
            if (string.IsNullOrEmpty(cli)) {
                cli = Guid.NewGuid().ToString();
                await SetLocalStorageItem(JSRuntime, "local_id", cli);
            }
            return cli;
        }


        public static async Task SetLocalStorageItem(IJSRuntime JSRuntime, string name,
            string value) {
            if (JSRuntime == null) {
                throw new ArgumentNullException(nameof(JSRuntime));
            }
            // Each storage helper calls a JavaScript function by name, so that function must exist
            // in the page's script.
            await JSRuntime.InvokeAsync<object>("localStorageHandler.setItem", new object[] { name, value });
        }

        public static async Task<string> GetLocalStorageItem(IJSRuntime JSRuntime,
            string name) {
            if (JSRuntime == null) {
                throw new ArgumentNullException(nameof(JSRuntime));
            }
            return await JSRuntime.InvokeAsync<string>("localStorageHandler.getItem",
                new object[] { name });
        }

        public static async Task RemoveLocalStorageItem(IJSRuntime JSRuntime,
            string name) {
            if (JSRuntime == null) {
                throw new ArgumentNullException(nameof(JSRuntime));
            }
            await JSRuntime.InvokeAsync<object>("localStorageHandler.removeItem", new object[] { name });
        }

        public static async Task ShowAlert(IJSRuntime JSRuntime,string mess) {
            if (JSRuntime == null) {
                throw new ArgumentNullException(nameof(JSRuntime));
            }
            await JSRuntime.InvokeAsync<object>("alertHandler.showAlert", new object[] { mess });
        }

    }

    /// <summary>
    /// Save worker requests, take new one only
    /// </summary>
    public class WorkerHubCache {
        /// <summary>
        /// Tracks the request count carried by the most recent request by timestamp, not by order
        /// of arrival.
        /// </summary>
        public int UserRequestsCount { get; private set; }
        DateTimeOffset UserRequestsDate { get; set; }
        /// <summary>
        /// Maps each request id to the newest timestamp seen for it.
        /// </summary>
        readonly Dictionary<string, DateTimeOffset> Requests = new Dictionary<string, DateTimeOffset>();
        /// <summary>
        /// Requests a screen is waiting on, keyed by request id, with the screen and dialog that
        /// were open when the request was added.
        /// </summary>
        Dictionary<string, ScreenDetail> TrackedRequests { get; set; } = new Dictionary<string, ScreenDetail>();

        private class ScreenDetail {
            public string TopElementId { get; set; }
            public string OpenDialogId { get; set; }
        }

        public WorkerHubCache(int RequestsCount) {
            // Starting a year in the past makes the first processed request's timestamp win and
            // set the count.
            this.UserRequestsDate = DateTimeOffset.Now.AddYears(-1);
            this.UserRequestsCount = RequestsCount;
        }

        /// <summary>
        /// Return only last message
        /// </summary>
        public ApiWorkerRequest ProcessMessage(ApiWorkerRequest request) {
            if (request == null) {
                throw new ArgumentNullException(nameof(request));
            }

            // Uses >= so a request with the same timestamp as the latest one also refreshes the
            // count.
            if (request.Timestamp >= this.UserRequestsDate) {
                this.UserRequestsDate = request.Timestamp;
                this.UserRequestsCount = request.UserRequestCount;
            }

            if (!Requests.ContainsKey(request.Id)) {
                Requests.Add(request.Id, request.Timestamp);
            }
            // Entries older than one hour are pruned on each call, except the current id, which
            // keeps the dictionary from growing without bound.
            foreach (var ff in Requests.Where(e => e.Key != request.Id && e.Value < DateTimeOffset.Now.AddHours(-1)).ToList()) {
                Requests.Remove(ff.Key);
            }
            // The request is returned only if it is not older than the newest already stored for
            // its id. For example, with 10:05 stored, a 10:03 arrival returns null, while a second
            // 10:05 arrival is returned again.
            if (Requests[request.Id] <= request.Timestamp) {
                Requests[request.Id] = request.Timestamp;
                return request;
            } else {
                return null;
            }
        }

        public void AddMessage(ApiWorkerRequest request, string screenTopElement, string screenOpenDialog,bool WaitForIt) {
            if (request == null) {
                throw new ArgumentNullException(nameof(request));
            }
            // The count is taken from the request as it is, without the timestamp check that
            // ProcessMessage applies.
            this.UserRequestsCount = request.UserRequestCount;
            if (WaitForIt) {
                // Dictionary.Add throws if the same request id is tracked twice.
                this.TrackedRequests.Add(request.Id,new ScreenDetail() { TopElementId= screenTopElement ,OpenDialogId= screenOpenDialog});
            }
        }

        public bool IsTrackedRequest(string requestId,string screenTopElement,out string RefreshDialog) {
            // The entry is removed on the first lookup whether or not the screen matches, so each
            // tracked request is reported at most once.
            if (this.TrackedRequests.ContainsKey(requestId)) {
                var detail = this.TrackedRequests[requestId];
                this.TrackedRequests.Remove(requestId);
                // The dialog id is returned only when the same top element is still the current
                // screen; otherwise the result is false.
                if (detail.TopElementId == screenTopElement) {
                    RefreshDialog = detail.OpenDialogId;
                    return true;
                }
                RefreshDialog = null;
                return false;
            } else {
                RefreshDialog = null;
                return false;
            }
        }
    }
}
