using BraviVan.Login;
using Bunit.TestDoubles;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Identity.Client;
using System.Security.Claims;

namespace BraviVan.Tests;

[Collection(DataApiCollection.Name)]
public class AccountTests : BunitContext
{
    public AccountTests()
    {
        this.AddAuthorization();
        Services.AddSingleton(new MyAuthenticationStateProvider());
        Services.AddSingleton(new AuthService(new PublicClientApplication("Anna Nováková", "anna.novakova@example.test", "test-oid", TimeSpan.FromHours(1)), "B2C_1_signin", ["api"]));
    }

    [Theory]
    [InlineData("adresy%3Fid%3D5", "http://localhost/adresy?id=5")]
    [InlineData("https%3A%2F%2Fjinde.example.test%2Fadresy", "http://localhost/")]
    public async Task ASignedOutPageSignsInLogsInToTheApiAndReturnsToItsPageOnThisSiteOnly(string returnPage, string landed)
    {
        var screen = await DataApiServer.Screen(this);
        screen.Token.AccessToken = null;
        screen.Token.CurrentUser = null;
        try
        {
            var nav = Services.GetRequiredService<BunitNavigationManager>();
            var connect = Render<ConnectApi>(p => p.Add(c => c.ReturnPage, returnPage));

            connect.WaitForAssertion(() => Assert.NotEmpty(nav.History), TimeSpan.FromSeconds(15));
            Assert.Equal(landed, nav.Uri);
            Assert.Equal("anna.novakova@example.test", screen.Token.CurrentUser.Login);
            Assert.Contains(JSInterop.Invocations["localStorageHandler.removeItem"], i => ConnectApi.ConnectionStateName.Equals(i.Arguments[0]));
        }
        finally
        {
            MyAuthenticationStateProvider.UserInfoFile.Delete();
        }
    }

    [Fact]
    public async Task ASecondSignInForTheSamePageIsARedirectLoop()
    {
        JSInterop.Mode = JSRuntimeMode.Loose;
        JSInterop.Setup<string>("localStorageHandler.getItem", ConnectApi.ConnectionStateName).SetResult("nastaveni;adresy");
        var connect = Render<ConnectApi>(p => p.Add(c => c.ReturnPage, "adresy"));

        connect.WaitForAssertion(() => Assert.Contains("Multiple redirects detected", connect.Markup), TimeSpan.FromSeconds(5));
        Assert.Contains(JSInterop.Invocations["localStorageHandler.setItem"], i => i.Arguments[1] == null);
    }

    [Theory]
    [InlineData(1, "token")]
    [InlineData(-1, null)]
    public void AnAccessTokenReadsAsNoneOnceItHasExpired(int minutes, string read)
    {
        var token = new UserToken { AccessToken = "token", ValidTo = DateTimeOffset.Now.AddMinutes(minutes) };
        Assert.Equal(read, token.AccessToken);
    }

    [Theory]
    [InlineData("test-oid", true)]
    [InlineData("other-oid", false)]
    public async Task TheTokenIsKeptForTheSameUserAndDroppedForAnother(string oid, bool kept)
    {
        var screen = await DataApiServer.Screen(this);
        var token = screen.Token;
        var other = new AuthenticationState(new ClaimsPrincipal(new ClaimsIdentity([new Claim("oid", oid), new Claim("emails", "x@example.test")], "test")));
        Assert.Equal(kept, ValidTokens.GetToken(other) == token);
    }
}
