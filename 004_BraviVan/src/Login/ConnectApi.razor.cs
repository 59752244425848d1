/*
 * Runs the sign-in handshake for the /connect route, then sends the browser to a return page.
 * OnInitializedAsync reads the cascaded authentication state and signs the user in interactively
 * if needed. It then gets a token through ValidTokens, signing in again if none comes back, and
 * asks the API to authorize the user. Before each interactive sign-in, ConState records the target
 * page in browser local storage, so a repeat for the same page in a row stops the flow with an
 * error. Progress and failures are shown through Status, StatusInfo and ErrMess, which the render
 * method reads inside MyScreen's NotAuthorized fragment.
 */
using Append.Blazor.Printing;
using PridaTra;
using BraviVan.Components;
using Microsoft.AspNetCore.Authorization;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.AspNetCore.Components.Routing;
using Microsoft.AspNetCore.SignalR.Client;
using Microsoft.Extensions.Primitives;
using Microsoft.Identity.Client;
using Microsoft.JSInterop;
using System;
using System.Linq;
using System.Security.Claims;
using System.Threading.Tasks;


namespace BraviVan.Login
{
    /// <summary>
    /// The second route fills ReturnPage from the last path segment; on plain /connect it stays
    /// null and is later treated as the root page.
    /// </summary>
    [Route("/connect")]
    [Route("/connect/{ReturnPage}")]
    public class ConnectApi : ComponentBase
    {
        /// <summary>
        /// Awaited once in OnInitializedAsync; after an interactive sign-in the state is read from
        /// AuthStateProvider instead, because this task still holds the earlier user.
        /// </summary>
        [CascadingParameter]
        
        private Task<AuthenticationState> authenticationStateTask { get; set; }
        [Inject]

        private NavigationManager Navigation { get; set; }

        [Parameter]
        public string ReturnPage { get; set; }

        [Inject]
        private IJSRuntime JSRuntime { get; set; }

        [Inject]
        private MyAuthenticationStateProvider AuthStateProvider { get; set; }

        [Inject]
        AuthService authService { get; set; }

        /// <summary>
        /// Set by ShowStatus and shown under the "Connecting" heading while Status is loading.
        /// </summary>
        public string StatusInfo { get; set; }

        /// <summary>
        /// Local storage key for the return pages recorded by ConState, joined with ";". It is
        /// removed after a successful connection and cleared when a loop is detected.
        /// </summary>
        public const string ConnectionStateName = "connection_state";
        /// <summary>
        /// Only loading and err are assigned in this class; the render method draws nothing for any
        /// other value.
        /// </summary>
        enum StatusType
        { 
            loading,
            login,
            logout,
            err
        }
        StatusType Status { get; set; }

        private string ErrMess { get; set; }

        /// <summary>
        /// Null until ObtainToken returns. Its UserAzureId decides which error layout is shown.
        /// </summary>
        private UserToken Token { get; set; }

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyScreen>(0);
            __builder.AddAttribute(1, "NotAuthorized", (Microsoft.AspNetCore.Components.RenderFragment)((__builder2) => {
                if (Status == StatusType.loading)
                {
                    __builder2.OpenElement(2, "div");
                    __builder2.AddAttribute(3, "class", "text-center");
                    __builder2.AddMarkupContent(4, "<div style=\"height:30vh;\"></div>\r\n                ");
                    __builder2.AddMarkupContent(5, "<h4>Connecting</h4>\r\n                ");
                    __builder2.OpenElement(6, "em");
                    __builder2.AddContent(7, StatusInfo);
                    __builder2.CloseElement();
                    __builder2.AddMarkupContent(8, "<br>\r\n                <div class=\"mt-3\"></div>\r\n                <img src=\"_content/BraviVan/content/msls-loader-light.gif\">");
                    __builder2.CloseElement();
                }
                if (Status == StatusType.err)
                {
                    __builder2.OpenElement(9, "div");
                    __builder2.AddAttribute(10, "class", "text-center");
                    __builder2.AddMarkupContent(11, "<div style=\"height:20vh;\"></div>");
                    // A token with a UserAzureId means sign-in worked but a later step failed. In
                    // that case the user's name, email and a sign-out button appear above the
                    // message; otherwise only a generic heading does.
                    string __tmpvar0; { 
                        __tmpvar0 = Token?.UserAzureId;
                    }
                    if(__tmpvar0 != null) {
                        __builder2.AddMarkupContent(12, "<img src=\"_content/BraviVan/content/b2c_small.png\" width=\"60\" height=\"60\" alt>\r\n                    <div style=\"height:2vh;\"></div>\r\n                    ");
                        __builder2.OpenElement(13, "h4");
                        __builder2.AddContent(14, 
                          Token.UserName
                        );
                        __builder2.CloseElement();
                        __builder2.AddMarkupContent(15, "\r\n                    ");
                        __builder2.OpenElement(16, "em");
                        __builder2.AddContent(17, 
                          Token.Email
                        );
                        __builder2.CloseElement();
                        __builder2.AddMarkupContent(18, "\r\n                    <div style=\"height:2vh;\"></div>\r\n                    ");
                        __builder2.OpenElement(19, "button");
                        __builder2.AddAttribute(20, "type", "button");
                        __builder2.AddAttribute(21, "class", "btn btn-light mx-3");
                        __builder2.AddAttribute(22, "onclick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, 
                                             SignOutClick
                        ));
                        __builder2.AddMarkupContent(23, "\r\n                        Sign out\r\n                    ");
                        __builder2.CloseElement();
                        __builder2.AddMarkupContent(24, "\r\n                    <div style=\"height:8vh;\"></div>\r\n                    ");
                        __builder2.OpenElement(25, "h6");
                        __builder2.AddAttribute(26, "class", "text-danger");
                        __builder2.AddContent(27, 
                          ErrMess
                        );
                        __builder2.CloseElement();
                    }
                    else
                    {
                        __builder2.AddMarkupContent(28, "<h4>Something went wrong</h4>\r\n                    <div style=\"height:2vh;\"></div>\r\n                    ");
                        __builder2.OpenElement(29, "h6");
                        __builder2.AddAttribute(30, "class", "text-danger");
                        __builder2.AddContent(31, 
                          ErrMess
                        );
                        __builder2.CloseElement();
                    }
                    __builder2.CloseElement();
                }
            }));
            __builder.CloseComponent();
        }

        /// <summary>
        /// Records a return page before an interactive sign-in. A null value does nothing. With
        /// "/orders" stored, "/home" makes the stored value "/orders;/home". A second "/orders"
        /// instead clears the key and throws, which OnInitializedAsync shows as an error.
        /// </summary>
        async Task ConState(string value)
        {
            if (value != null)
            {
                string UsedItems = await ValidTokens.GetLocalStorageItem(JSRuntime, ConnectionStateName);

                if (!String.IsNullOrEmpty(UsedItems))
                {
                    if (UsedItems.Contains(value))
                    {
                        // The key is cleared before throwing, so the next visit starts with an
                        // empty list instead of failing again at once.
                        await ValidTokens.SetLocalStorageItem(JSRuntime, ConnectionStateName, null);
                        throw new Exception("Something went wrong. Multiple redirects detected.");
                    }
                    else
                        value = UsedItems + ";" + value;
                }

                await ValidTokens.SetLocalStorageItem(JSRuntime, ConnectionStateName, value);
            }
        }

        /// <summary>
        /// Null messages are skipped. "obtaining token" becomes "- obtaining token...".
        /// StateHasChanged renders it immediately, and the 500 ms pause keeps each step visible, so
        /// every call adds half a second to the connection.
        /// </summary>
        public async Task ShowStatus(string mess)
        {
            if (mess == null)
                return;

            StatusInfo = "- " + mess + "...";
            StateHasChanged();
            await Task.Delay(500);
        }

        protected override async Task OnInitializedAsync()
        {
            try
            {
                Status = StatusType.loading;

                await ShowStatus("checking authentication state");
                var state = await authenticationStateTask;
                
                // An unauthenticated user goes to interactive sign-in, and the page goes on with
                // the state the auth state provider then gives.
                if (!state.User.Identity.IsAuthenticated)
                {
                    await ShowStatus("redirecting");
                    // A null ReturnPage is recorded as "/", the same page the final navigation
                    // falls back to.
                    await ConState(ReturnPage ?? "/");

                    var result = await authService.SignInInteractively(System.Threading.CancellationToken.None);
                    // The sign-in result is handed to the provider first, so the state read next
                    // describes the newly signed-in user.
                    AuthStateProvider.Login(result);
                    state = await AuthStateProvider.GetAuthenticationStateAsync();
                }

                await ShowStatus("obtaining token");
                Token = await ValidTokens.ObtainToken(state, JSRuntime);

                // No usable token is handled like an unauthenticated user rather than as an error;
                // a second sign-in for the same page in a row counts as a redirect loop (ConState).
                if (Token == null)
                {
                    await ShowStatus("obtaining token failed - redirecting");
                    await ConState(ReturnPage ?? "/");
                    var result = await authService.SignInInteractively(System.Threading.CancellationToken.None);
                    AuthStateProvider.Login(result);
                    // No null check follows, so a second failed attempt leaves Token null and the
                    // flow continues to API authorization.
                    Token = await ValidTokens.ObtainToken(await AuthStateProvider.GetAuthenticationStateAsync(), JSRuntime);
                }

                await ShowStatus("user authorization");
                // An UnauthorizedAccessException from here or any earlier step lands in the first
                // catch block; every other exception lands in the second.
                await ValidTokens.APIAuthorization();
                // Signed in and known to the API: the redirects recorded for the loop check end here.
                if (Token?.CurrentUser != null)
                    await ValidTokens.RemoveLocalStorageItem(JSRuntime, ConnectionStateName);

                // A given ReturnPage is URL-decoded and then checked by LocalReturnPage; for
                // example "%2Forders" becomes "/orders".
                if (ReturnPage == null)
                    ReturnPage = "/";
                else
                    ReturnPage = LocalReturnPage(System.Web.HttpUtility.UrlDecode(ReturnPage));

                    // Runs after either branch. The false argument asks for client-side navigation
                    // rather than a full page load.
                    Navigation.NavigateTo(ReturnPage, false);
            }
            catch(System.UnauthorizedAccessException ex) 
            { 
                // The message combines the API's application name with the exception text, and
                // Status switches to err so the error layout renders.
                await Task.Delay(1000);
                ErrMess = "Access to application '" + BraviVan.API.DataSource.API.ApplicationName + "' is not allowed (" + ex.Message + ")";
                Status = StatusType.err;
                StateHasChanged();
            }
            catch (Exception ex)
            {
                // This also covers the redirect-loop exception from ConState, whose text is shown
                // as is.
                ErrMess = ex.Message;
                Status = StatusType.err;
                StateHasChanged();
            }
        }

        /// <summary>
        /// Resolves the page against the app's base URI and keeps it only if the result still
        /// starts with that base, ignoring case. A relative path such as "orders" stays. An
        /// absolute address on another host becomes "/".
        /// </summary>
        private string LocalReturnPage(string page)
        {
            var uri = Navigation.ToAbsoluteUri(page);
            return uri.AbsoluteUri.StartsWith(Navigation.BaseUri, StringComparison.OrdinalIgnoreCase) ? page : "/";
        }

        /// <summary>
        /// "logout" has no leading slash, so it resolves relative to the app's base URI.
        /// </summary>
        void SignOutClick(Microsoft.AspNetCore.Components.Web.MouseEventArgs args) 
        {
            Navigation.NavigateTo("logout");
        }
        void ReloadClick(Microsoft.AspNetCore.Components.Web.MouseEventArgs args)
        {
            Navigation.NavigateTo("/");
        }
    }

}
