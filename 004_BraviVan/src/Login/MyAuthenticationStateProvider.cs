/*
 * Supplies Blazor's authentication state from a JSON file of user info kept under the local
 * application data folder. Login writes the MSAL result's token, expiry, name, email and oid to
 * that file, and Logout deletes it. Both then tell Blazor the state has changed.
 * GetAuthenticationStateAsync re-reads the file on every call. It returns an authenticated
 * principal only when a user name is stored, and an anonymous one otherwise. An expired file is
 * deleted on read, so the state falls back to anonymous once the token's expiry passes.
 */
namespace BraviVan.Login {

    using Microsoft.AspNetCore.Components.Authorization;
    using Microsoft.Identity.Client;
    using Newtonsoft.Json;
    using Models;
    using System;
    using System.IO;
    using System.Linq;
    using System.Net.Http;
    using System.Security.Claims;
    using System.Threading.Tasks;

    public class MyAuthenticationStateProvider : AuthenticationStateProvider {

        public class UserInfoFile {
            public string Token { get; set; }
            public DateTimeOffset? ExpiresOn { get; set; }
            public string UserName { get; set; }
            public string Email { get; set; }
            public string Oid { get; set; }

            public void Write() {
                var path = GetFilePath();
                var json = JsonConvert.SerializeObject(this);
                File.WriteAllText(path, json);
            }

            public static UserInfoFile Read() {
                var path = GetFilePath();
                if (!File.Exists(path)) {
                    return null;
                }
                var json = File.ReadAllText(path);
                var ui = JsonConvert.DeserializeObject<UserInfoFile>(json);
                // When ExpiresOn is null this comparison is false, so a file with no expiry is
                // kept and returned.
                if (ui.ExpiresOn<DateTimeOffset.UtcNow) {
                    File.Delete(path);
                    return null;
                }
                return ui;
            }

            public static void Delete() {
                var path = GetFilePath();
                if (File.Exists(path)) {
                    File.Delete(path);
                }
            }
            /// <summary>
            /// Creates the IOAPP folder on demand so that Write does not fail the first time it
            /// runs.
            /// </summary>
            private static string GetFilePath() {
                string userFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                var fd = Path.Combine(userFolder, "IOAPP");
                if (!Directory.Exists(fd)) {
                    Directory.CreateDirectory(fd);
                }
                return Path.Combine(fd, "user_info.json");
            }
        }

        public MyAuthenticationStateProvider() {
        }

        public  void Login(AuthenticationResult result) {
            ArgumentNullException.ThrowIfNull(result);
            // The name and email come from the token's "name" and "emails" claims. FirstOrDefault
            // leaves either one null when its claim is absent.
            var ui = new UserInfoFile() {
                Token = result.AccessToken,
                ExpiresOn = result.ExpiresOn,
                Oid = result.UniqueId,
                UserName = result.ClaimsPrincipal.Claims.Where(e => e.Type == "name").Select(e => e.Value).FirstOrDefault(),
                Email = result.ClaimsPrincipal.Claims.Where(e => e.Type == "emails").Select(e => e.Value).FirstOrDefault()
            };
            ui.Write();
            // Passes a fresh state task so that listening components re-render with the user just
            // saved.
            NotifyAuthenticationStateChanged(this.GetAuthenticationStateAsync());
        }

        public   void Logout() {
            UserInfoFile.Delete();
            NotifyAuthenticationStateChanged(this.GetAuthenticationStateAsync());
        }
        public override async Task<AuthenticationState> GetAuthenticationStateAsync() {
            var identity = new ClaimsIdentity();
            try {
                var state = UserInfoFile.Read();
                // No file, an expired file, or a missing user name all leave the identity without
                // claims and without an authentication type, so IsAuthenticated is false.
                if (state?.UserName != null) {
                    // A claim whose stored value is missing is left out, so UserToken reports the
                    // missing email or oid itself.
                    var claims = new List<Claim> {
                        new Claim("http://schemas.xmlsoap.org/ws/2005/05/identity/claims/name",state.UserName)
                    };
                    if (state.Email != null) claims.Add(new Claim("emails",state.Email));
                    if (state.Oid != null) claims.Add(new Claim("oid",state.Oid));
                    // Giving an authentication type is what makes the identity count as
                    // authenticated.
                    identity = new ClaimsIdentity(claims, "Server authentication");
                }
                await Task.Delay(1);
            } catch (HttpRequestException httpRequestException) {
                System.Console.WriteLine("Request failed:" + httpRequestException.ToString());
            }
            return new AuthenticationState(new ClaimsPrincipal(identity));
        }
    }
}
