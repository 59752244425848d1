using System.IO;
using System.Net;
using System.Reflection;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Threading;
using BraviVan.API;
using BraviVan.Login;
using BraviVan.Models;
using PridaTra;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.Extensions.DependencyInjection;
using System.Security.Claims;
using Microsoft.Identity.Client;

// The classes share static state of the client (the signed-in token, the worker hub client), so
// they run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BraviVan.Tests;

/// <summary>
/// Tests whose job goes through the data API: they share the one signed-in token, so they run
/// apart from the parallel tests.
/// </summary>
[CollectionDefinition(Name, DisableParallelization = true)]
public class DataApiCollection
{
    public const string Name = "data API";
}

/// <summary>
/// The data API stand-in (stubs/DataApi) started once in this process on 127.0.0.1, over a copy of
/// its data folder, and a screen whose user (anna.novakova@example.test) is signed in to it.
/// </summary>
public static class DataApiServer
{
    static readonly Lazy<string> Root = new(() => Start());
    public static string Outbox => Path.Combine(Root.Value, "outbox");

    static string Start([CallerFilePath] string here = "")
    {
        var root = Directory.CreateTempSubdirectory("dataapi").FullName;
        var data = Path.Combine(Path.GetDirectoryName(here), "../../stubs/DataApi/data");
        Directory.CreateDirectory(Path.Combine(root, "data"));
        foreach (var f in Directory.GetFiles(data))
            File.Copy(f, Path.Combine(root, "data", Path.GetFileName(f)));
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        var url = $"http://127.0.0.1:{port}";
        var main = typeof(DataApi.Api).Assembly.EntryPoint;
        new Thread(() => main.Invoke(null, [new[] { "--urls", url, "--contentRoot", root, "--Logging:LogLevel:Default", "Warning" }])) { IsBackground = true }.Start();
        for (int i = 0; i < 300; i++)
        {
            try
            {
                using var client = new TcpClient("127.0.0.1", port);
                break;
            }
            catch (SocketException)
            {
                Thread.Sleep(100);
            }
        }
        DataSource.API = new ApiConfiguration
        {
            UriData = url + "/api/",
            UriWorkerHub = url + "/workerhub",
            ClientApp = "BraviVan.Tests",
            ApplicationName = "BraviVan"
        };
        return root;
    }

    /// <summary>Waits for a condition no render reports: a navigation, a script call, a record in the API.</summary>
    public static Task Until(Action check) => Until(() => { check(); return Task.CompletedTask; });

    public static async Task Until(Func<Task> check)
    {
        for (var end = DateTime.UtcNow.AddSeconds(15); ; await Task.Delay(50))
        {
            try
            {
                await check();
                return;
            }
            catch (Exception) when (DateTime.UtcNow < end)
            {
            }
        }
    }

    /// <summary>Waits until the user's background tasks, also those of earlier tests, have finished.</summary>
    public static async Task Idle(MyScreenData screen)
    {
        var active = new WorkerRequestQuery();
        active.AddValue("ActiveRequests", true);
        await Until(async () => Assert.Empty(await screen.LoadDataAsync<ApiWorkerRequest>(active, false)));
    }

    /// <summary>
    /// Waits for the screen's worker hub client and connects it, as a page with pending requests
    /// has it; the stand-in's first report of a task may otherwise come before a slow connection.
    /// </summary>
    public static async Task HubConnected(MyScreenData screen)
    {
        await Until(() => Assert.NotNull(screen.ApiWorkerClient));
        await screen.ApiWorkerClient.Connect();
        await Until(() => Assert.True(screen.ApiWorkerClient.IsConnected));
    }

    /// <summary>
    /// The components rendered side by side under the screen, cascaded as "Screen" as MyScreen does.
    /// </summary>
    public static IRenderedComponent<Bunit.Rendering.ContainerFragment> InScreen(BunitContext ctx, MyScreenData screen, params Type[] components) =>
        ctx.Render(b =>
        {
            b.OpenComponent<CascadingValue<MyScreenData>>(0);
            b.AddAttribute(1, "Name", "Screen");
            b.AddAttribute(2, "Value", screen);
            b.AddAttribute(3, "ChildContent", (RenderFragment)(c =>
            {
                foreach (var type in components)
                {
                    c.OpenComponent(4, type);
                    c.CloseComponent();
                }
            }));
            b.CloseComponent();
        });

    /// <summary>
    /// A screen as TestScreen makes it, made once its token is signed in and logged in to the API,
    /// as MyScreen does.
    /// </summary>
    public static async Task<MyScreenData> Screen(BunitContext ctx)
    {
        _ = Root.Value;
        // Renders that answer the API or the hub may come late on a busy machine.
        BunitContext.DefaultWaitTimeout = TimeSpan.FromSeconds(10);
        ctx.JSInterop.Mode = JSRuntimeMode.Loose;
        ctx.JSInterop.Setup<string>("bravivan.jsHelper.GetScriptVersion").SetResult("10");
        var state = new AuthenticationState(new ClaimsPrincipal(new ClaimsIdentity([new Claim("oid", "test-oid"), new Claim("emails", "tester@example.test")], "test")));
        await ValidTokens.ObtainToken(state, ctx.JSInterop.JSRuntime);
        var token = ValidTokens.GetToken(state);
        var signIn = await new PublicClientApplication("Anna Nováková", "anna.novakova@example.test", "test-oid", TimeSpan.FromHours(1))
            .AcquireTokenInteractive([]).ExecuteAsync(CancellationToken.None);
        token.AccessToken = signIn.AccessToken;
        token.ValidTo = signIn.ExpiresOn;
        // Replaced, not cleared first: screens of earlier tests may still read the shared token.
        token.CurrentUser = await DataSource.LoginToAPI(token);
        token.WorkerCache = new WorkerHubCache(token.CurrentUser.UserRequestCount);
        // Screens of other tests, made without the API, leave the one shared worker hub client
        // failed (CreateFails) or without a hub ticket; this screen gets a client of its own.
        var hub = typeof(WorkerHubClient);
        if (hub.GetProperty("Instance", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null) is WorkerHubClient old)
            await old.DisposeAsync();
        hub.GetProperty("Instance", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
        hub.GetField("CreateFails", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, false);
        return new MyScreenData(ctx.Services.GetRequiredService<NavigationManager>(), ctx.JSInterop.JSRuntime, state) { PageUri = "test" };
    }
}
