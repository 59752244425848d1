// Stand-in for the data API server and the worker hub (SignalR) that BraviVan's DataSource and
// WorkerHubClient talk to: GET {UriData}{path}/?param=..., POST {UriData}{type} and
// DELETE {UriData}{Type}/{id} under /api/, the hub at /workerhub, and the /mslogin page.
// Records are kept in memory, seeded from the data/*.json files beside this one; background
// tasks run in-process and report over the hub. Start: dotnet run --project stubs/DataApi --urls http://127.0.0.1:5080
using DataApi;
using Microsoft.AspNetCore.SignalR;

var builder = WebApplication.CreateBuilder(args);
builder.Services.AddSignalR();
// The example runs on http://127.0.0.1:5090; any origin on this machine is let in.
builder.Services.AddCors(o => o.AddDefaultPolicy(p => p
    .SetIsOriginAllowed(origin => new Uri(origin).Host is "127.0.0.1" or "localhost")
    .AllowAnyHeader().AllowAnyMethod().AllowCredentials()));

var app = builder.Build();
Api.Init(app.Environment.ContentRootPath, app.Services.GetRequiredService<IHubContext<WorkerHub>>());
app.UseCors();

// The hub ticket from IOWorkerHubAuthorize travels in the "watoken" header, which a browser sends
// only on the negotiate request, so it is checked there.
app.Use(async (ctx, next) =>
{
    if (ctx.Request.Path.StartsWithSegments("/workerhub/negotiate") && !Api.HubTicketValid(ctx))
    {
        ctx.Response.StatusCode = 401;
        return;
    }
    await next();
});
app.MapHub<WorkerHub>("/workerhub");
app.MapGet("/mslogin", Api.MsLogin);
app.Map("/api/{**path}", Api.Handle);
app.Run();
