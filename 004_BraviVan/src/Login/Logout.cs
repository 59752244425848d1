using Microsoft.AspNetCore.Components;

namespace BraviVan.Login
{
    /// <summary>
    /// The "logout" page (ConnectApi's Sign out, MyScreenData.Logout): removes the signed-in
    /// accounts and the stored token, then returns to connect.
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

        protected override async Task OnInitializedAsync()
        {
            await authService.LogoutAsync();
            AuthStateProvider.Logout();
            Navigation.NavigateTo("connect");
        }
    }
}
