// Stand-in for the outside servers the program talks to, serving only the calls the project
// makes: the product's web API (configuration and user profiles, Api.cs; project and user
// administration, Admin.cs; live messaging and its SignalR hub, GoLive.cs; SQL, procedures,
// documents and the report library, Data.cs), Azure AD B2C sign-in for MSAL and the Entra ID
// sign-in for Microsoft 365 (SignIn.cs), Microsoft Graph mail and shared files (Graph.cs), the
// cloud template storage (TemplateStore.cs), QuickBooks Online's OAuth server, redirect service
// and company API (Qbo.cs), and a mail server for the SMTP path (Smtp.cs). One ASP.NET Core
// program on 127.0.0.1; its users, projects and profiles come from data.json beside it, the
// demo template store from store/, the shared files from drive/, a new QuickBooks company from
// qbo-seed.json and the report library from reports.json. What a run changes (data, uploads,
// sent mail, companies, documents) is kept in the state folder (--StateDir, default "state"
// beside the binary), seeded from those on the first start.
//
// Run: start.sh (makes the certificate), or: dotnet WebApi.dll --urls https://127.0.0.1:5443
//        --Kestrel:Certificates:Default:Path=certs/server.pem --Kestrel:Certificates:Default:KeyPath=certs/server.key
//        [--SqlServer=127.0.0.1,14333] [--StateDir=DIR] [--SmtpPort=2525]
using System.Text.Json.Nodes;
using WebApi;

var builder = WebApplication.CreateBuilder(new WebApplicationOptions { Args = args, ContentRootPath = AppContext.BaseDirectory });
builder.Logging.SetMinimumLevel(LogLevel.Warning);
builder.Services.AddSignalR();
var app = builder.Build();

var state = new State(app.Configuration["StateDir"] ?? Path.Combine(AppContext.BaseDirectory, "state"),
                      AppContext.BaseDirectory, app.Configuration["SqlServer"] ?? "127.0.0.1,14333");

// Every /api call but the B2C configuration (asked for before sign-in) needs a token this
// stand-in issued; the signed-in user is kept in Items["user"].
app.Use(async (ctx, next) =>
{
    var path = ctx.Request.Path.Value ?? "";
    if (path.StartsWith("/api/", StringComparison.OrdinalIgnoreCase) && !path.Equals("/api/Config/B2C", StringComparison.OrdinalIgnoreCase))
    {
        var user = state.UserFromBearer(ctx.Request.Headers.Authorization.ToString());
        if (user == null)
        {
            ctx.Response.StatusCode = 401;
            return;
        }
        ctx.Items["user"] = user;
    }
    await next();
});

SignIn.Map(app, state);
Api.Map(app, state);
Admin.Map(app, state);
GoLive.Map(app, state);
Data.Map(app, state);
TemplateStore.Map(app, state);
Graph.Map(app, state);
Qbo.Map(app, state);
Smtp.Start(Path.Combine(state.Dir, "smtp"), int.Parse(app.Configuration["SmtpPort"] ?? "2525"));

app.Run();

namespace WebApi
{
    static class Http
    {
        public static JsonObject User(this HttpContext ctx) => (JsonObject)ctx.Items["user"];
        public static string BaseUrl(this HttpRequest r) => $"{r.Scheme}://{r.Host}";
        public static IResult Json(JsonNode n) => Results.Content(n?.ToJsonString() ?? "null", "application/json");
    }
}
