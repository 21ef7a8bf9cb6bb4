// Part of the web stand-in (see Program.cs): the product's web API under /api (the paths
// nordaTec's ctxAPIMappings names), answering from data.json.
using System.Text.Json.Nodes;

namespace WebApi
{
    static class Api
    {
        public static void Map(WebApplication app, State st)
        {
            var api = app.MapGroup("/api");

            // The B2C settings for a configuration key, asked for before sign-in.
            api.MapGet("/Config/B2C", (string ConfKey, string AppKey) =>
            {
                var conf = st.Data["B2CConfigs"][ConfKey ?? ""];
                if (conf == null || !KnownApp(st, AppKey)) return Results.NotFound();
                return Http.Json(conf.DeepClone());
            });

            // A general configuration (e.g. the QuickBooks one), with {Base} made this server's address.
            api.MapGet("/Config/General", (HttpRequest r, string ConfKey, string AppKey) =>
            {
                var conf = st.Data["GeneralConfigs"][ConfKey ?? ""];
                if (conf == null || !KnownApp(st, AppKey)) return Results.NotFound();
                return Results.Content(conf.ToJsonString().Replace("{Base}", r.BaseUrl()), "application/json");
            });

            // The signed-in user's project profiles (not those waiting for activation).
            api.MapGet("/Profiles", (HttpContext ctx, string AppKey) =>
            {
                if (!KnownApp(st, AppKey)) return Results.NotFound();
                var user = ctx.User();
                return Http.Json(new JsonArray(user["Profiles"].AsArray().Where(p => !((bool?)p["Pending"] ?? false))
                    .Select(p => ProjectUser(st, user, p.AsObject())).Where(p => p != null).ToArray()));
            });
        }

        static bool KnownApp(State st, string appKey) => st.Data["AppKeys"].AsArray().Any(k => (string)k == appKey);

        /// <summary>A ProjectUser: the user, the project (its connection string aimed at the SQL Server
        /// stand-in) and the user's profiles in it.</summary>
        public static JsonNode ProjectUser(State st, JsonObject user, JsonObject profile)
        {
            var prj = st.Project((string)profile["ProjectId"]);
            if (prj == null) return null;
            string uRef = (string)user["UserRef"], pId = (string)prj["ProjectId"];
            var app = (profile["AppProfile"]?.DeepClone() ?? new JsonObject()).AsObject();
            app["UserRef"] = uRef;
            app["ProjectId"] = pId;
            var gen = (profile["GeneralProfile"]?.DeepClone() ?? new JsonObject()).AsObject();
            gen["UserRef"] = uRef;
            return new JsonObject
            {
                ["UserRef"] = uRef, ["RoleRef"] = (string)profile["RoleRef"], ["ProjectId"] = pId,
                ["ProjectName"] = (string)prj["ProjectName"],
                ["ProjectConnectionString"] = ((string)prj["ProjectConnectionString"]).Replace("{SqlServer}", st.SqlServer),
                ["DbName"] = (string)prj["DbName"], ["AdminEmail"] = (string)prj["AdminEmail"],
                ["UserName"] = (string)user["DisplayName"], ["Email"] = (string)user["Email"],
                ["IsDemo"] = (bool?)prj["IsDemo"] ?? false, ["IsActivation"] = false,
                ["AccountExpiry"] = (DateTime?)prj["AccountExpiry"] ?? DateTime.MinValue,
                ["GeneralProfile"] = gen, ["AppProfile"] = app
            };
        }
    }
}
