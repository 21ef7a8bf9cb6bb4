// Stand-in for the outside servers the program talks to: the product's web API (configuration,
// user profiles, project administration), Azure AD B2C sign-in for MSAL (authority
// https://{host}/tfp/{tenant}/{policy}), the cloud template storage (dalneRioDownload /
// dalneRioUpload) and, as they arrive, Microsoft Graph, Entra ID and the QuickBooks redirect
// endpoint. One ASP.NET Core program on 127.0.0.1; its users, projects and profiles come from
// data.json beside it and the demo template store from store/. What the run changes (data and
// uploaded templates) is kept in the state folder (--StateDir, default "state" beside the binary),
// seeded from those files on the first start.
//
// Run: dotnet WebApi.dll --urls https://127.0.0.1:5443
//        --Kestrel:Certificates:Default:Path=certs/server.pem --Kestrel:Certificates:Default:KeyPath=certs/server.key
//        [--SqlServer=127.0.0.1,14333] [--StateDir=DIR]
using System.Text.Json.Nodes;
using WebApi;

var builder = WebApplication.CreateBuilder(new WebApplicationOptions { Args = args, ContentRootPath = AppContext.BaseDirectory });
builder.Logging.SetMinimumLevel(LogLevel.Warning);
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

B2C.Map(app, state);
Api.Map(app, state);
TemplateStore.Map(app, state);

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
