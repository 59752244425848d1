using Microsoft.AspNetCore.Components;
using Microsoft.JSInterop;

namespace BraviVan.Login
{
    /// <summary>
    /// The "logout" page (ConnectApi's Sign out, MyScreenData.Logout): removes the signed-in
    /// accounts, the stored token and connect's record of redirects (a deliberate sign-out starts a
    /// fresh sign-in), then returns to connect.
    /// </summary>
    [Route("/logout")]
    public class Logout : ComponentBase
    {
        [Inject]
        private NavigationManager Navigation { get; set; }
        [Inject]
        private MyAuthenticationStateProvider AuthStateProvider { get; set; }
        [Inject]
        private AuthService authService { get; set; }
        [Inject]
        private IJSRuntime JSRuntime { get; set; }

        protected override async Task OnInitializedAsync()
        {
            await authService.LogoutAsync();
            AuthStateProvider.Logout();
            await ValidTokens.RemoveLocalStorageItem(JSRuntime, ConnectApi.ConnectionStateName);
            Navigation.NavigateTo("connect");
        }
    }
}
