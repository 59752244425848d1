using System.Security.Claims;
using BraviVan.API;
using BraviVan.Login;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.Extensions.DependencyInjection;

namespace BraviVan.Tests;

/// <summary>
/// A screen for components under test: a signed-in user without an API session, so texts come
/// back untranslated, and a data API that is not configured.
/// </summary>
public static class TestScreen
{
    public static async Task<MyScreenData> Create(BunitContext ctx)
    {
        ctx.JSInterop.Mode = JSRuntimeMode.Loose;
        DataSource.API ??= new ApiConfiguration();
        var identity = new ClaimsIdentity([new Claim("oid", "test-oid"), new Claim("emails", "tester@example.test")], "test");
        var state = new AuthenticationState(new ClaimsPrincipal(identity));
        await ValidTokens.ObtainToken(state, ctx.JSInterop.JSRuntime);
        return new MyScreenData(ctx.Services.GetRequiredService<NavigationManager>(), ctx.JSInterop.JSRuntime, state);
    }
}
