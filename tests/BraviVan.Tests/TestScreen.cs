using System.Reflection;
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
/// back untranslated, and no data API.
/// </summary>
public static class TestScreen
{
    public static async Task<MyScreenData> Create(BunitContext ctx)
    {
        ctx.JSInterop.Mode = JSRuntimeMode.Loose;
        // The current page script, so the screen asks for no reload; the hub address is never
        // connected to, as the user has no pending requests.
        ctx.JSInterop.Setup<string>("bravivan.jsHelper.GetScriptVersion").SetResult("10");
        DataSource.API ??= new ApiConfiguration() { UriWorkerHub = "http://127.0.0.1:5080/workerhub" };
        var identity = new ClaimsIdentity([new Claim("oid", "test-oid"), new Claim("emails", "tester@example.test")], "test");
        var state = new AuthenticationState(new ClaimsPrincipal(identity));
        await ValidTokens.ObtainToken(state, ctx.JSInterop.JSRuntime);
        // Without an API session the screen's worker hub start would go to connect with a page the
        // screen gets only after its constructor, and show that error box beside the test's own;
        // the screen starts no hub client, as after a failed start (DataApiServer.Screen resets it).
        typeof(WorkerHubClient).GetField("CreateFails", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, true);
        return new MyScreenData(ctx.Services.GetRequiredService<NavigationManager>(), ctx.JSInterop.JSRuntime, state);
    }
}
