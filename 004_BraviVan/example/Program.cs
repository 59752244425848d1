/*
 * Builds the WebAssembly host, mounts App at #app, reads the API and sign-in settings from
 * configuration, records host facts, registers authentication services and runs the app.
 */
using BraviVan.API;
using BraviVan.Login;
using BraviVan.Models;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.AspNetCore.Components.WebAssembly.Hosting;
using Microsoft.Identity.Client;

var builder = WebAssemblyHostBuilder.CreateDefault(args);
builder.RootComponents.Add<Example.App>("#app");

// wwwroot/appsettings.json: the data API and worker hub addresses, and the user the sign-in stand-in signs in.
DataSource.API = builder.Configuration.GetSection("ApiConfiguration").Get<ApiConfiguration>();
MyAppData.Instance = new MyAppData { IsInBrowser = true, IsAndroid = false };
MyScreenData.SetAppVersion(typeof(Program).Assembly.FullName);

var signIn = builder.Configuration.GetSection("SignIn");
IPublicClientApplication client = new PublicClientApplication(signIn["UserName"], signIn["Email"], signIn["Oid"],
    TimeSpan.FromMinutes(signIn.GetValue<double>("TokenMinutes")));
// DataSource.API must be read first, because its Scope is the only scope handed to AuthService.
builder.Services.AddSingleton(new AuthService(client, signIn["Policy"], [DataSource.API.Scope]));
builder.Services.AddSingleton<MyAuthenticationStateProvider>();
// Both types resolve to one instance, so Logout and the framework see the same sign-in state.
builder.Services.AddSingleton<AuthenticationStateProvider>(sp => sp.GetRequiredService<MyAuthenticationStateProvider>());
builder.Services.AddAuthorizationCore();
builder.Services.AddCascadingAuthenticationState();

await builder.Build().RunAsync();
