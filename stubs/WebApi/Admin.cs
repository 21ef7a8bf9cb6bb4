// Part of the web stand-in (see Program.cs): the web API's project and user administration
// (nordaTec's GetConnectionsService calls: activations, connections, demo requests, profiles,
// roles, project information, sessions) over data.json. A project's users are managed by its
// Admin role or by staff ("IsStaff"); profiles marked "Pending" wait for activation.
using System.Text.Json.Nodes;

namespace WebApi
{
    static class Admin
    {
        public static void Map(WebApplication app, State st)
        {
            var api = app.MapGroup("/api");

            api.MapGet("/Profiles/Activation", (HttpContext ctx) =>
                Http.Json(new JsonArray(Profiles(ctx.User(), true).Select(p => Api.ProjectUser(st, ctx.User(), p)).Where(p => p != null).ToArray())));

            // Activates the signed-in user's pending profile in the posted ProjectUser's project.
            api.MapPost("/App/Activate", async (HttpContext ctx) =>
            {
                var posted = await JsonNode.ParseAsync(ctx.Request.Body);
                var user = ctx.User();
                var p = Profiles(user, true).FirstOrDefault(x => Same(x["ProjectId"], posted?["ProjectId"]));
                if (p == null) return Results.NotFound();
                st.Change(() => p.Remove("Pending"));
                return Http.Json(Api.ProjectUser(st, user, p));
            });

            api.MapGet("/Profiles/All", (HttpContext ctx, string ProjectId, string Activations) =>
            {
                if (!IsAdmin(st, ctx.User(), ProjectId)) return Results.StatusCode(403);
                var pending = Activations == "Yes";
                return Http.Json(new JsonArray(st.Users.SelectMany(u => Profiles(u, pending)
                    .Where(p => Same(p["ProjectId"], ProjectId)).Select(p => Api.ProjectUser(st, u, p))).ToArray()));
            });

            api.MapPost("/Profiles/General", async (HttpContext ctx) =>
            {
                var posted = (await JsonNode.ParseAsync(ctx.Request.Body))?.AsObject();
                if (posted == null) return Results.BadRequest();
                var user = ctx.User();
                st.Change(() =>
                {
                    foreach (var p in user["Profiles"].AsArray())
                    {
                        var g = posted.DeepClone().AsObject();
                        g.Remove("UserRef");
                        p["GeneralProfile"] = g;
                    }
                    return 0;
                });
                return Results.Ok();
            });

            api.MapPost("/Profiles/App", async (HttpContext ctx) =>
            {
                var posted = (await JsonNode.ParseAsync(ctx.Request.Body))?.AsObject();
                var target = st.UserByRef((string)posted?["UserRef"] ?? "");
                var pId = (string)posted?["ProjectId"];
                if (target == null || !(target == ctx.User() || IsAdmin(st, ctx.User(), pId))) return Results.StatusCode(403);
                var p = Profiles(target, null).FirstOrDefault(x => Same(x["ProjectId"], pId));
                if (p == null) return Results.NotFound();
                st.Change(() =>
                {
                    var a = posted.DeepClone().AsObject();
                    a.Remove("UserRef");
                    a.Remove("ProjectId");
                    return p["AppProfile"] = a;
                });
                return Results.Ok();
            });

            api.MapPost("/Profiles/Delete", async (HttpContext ctx, string ProjectId) =>
            {
                var posted = await JsonNode.ParseAsync(ctx.Request.Body);
                if (!IsAdmin(st, ctx.User(), ProjectId)) return Results.StatusCode(403);
                var target = st.UserByRef((string)posted?["UserRef"] ?? "");
                var p = target == null ? null : Profiles(target, null).FirstOrDefault(x => Same(x["ProjectId"], ProjectId));
                if (p == null) return Results.NotFound();
                st.Change(() => target["Profiles"].AsArray().Remove(p));
                return Http.Json(JsonValue.Create((string)target["UserRef"]));
            });

            // Records an activation action on a project's record (Action, RecId).
            api.MapPost("/Users/Register", (HttpContext ctx, string ProjectId, string Action, string RecId) =>
            {
                if (!IsAdmin(st, ctx.User(), ProjectId)) return Results.StatusCode(403);
                st.Change(() => Add(List(st, "Registrations"), new JsonObject
                {
                    ["ProjectId"] = ProjectId, ["Action"] = Action, ["RecId"] = RecId,
                    ["By"] = (string)ctx.User()["UserRef"], ["Date"] = DateTime.UtcNow
                }));
                return Results.Ok();
            });

            // Registers a user (new, or known by e-mail) with a pending profile in the posted app profile's project.
            api.MapPost("/Users/RegisterNew", async (HttpContext ctx, string UserName, string UserEmail) =>
            {
                var posted = (await JsonNode.ParseAsync(ctx.Request.Body))?.AsObject();
                var pId = (string)posted?["ProjectId"];
                if (st.Project(pId ?? "") == null || string.IsNullOrWhiteSpace(UserEmail)) return Results.BadRequest();
                if (!IsAdmin(st, ctx.User(), pId)) return Results.StatusCode(403);
                var uRef = st.Change(() =>
                {
                    var u = st.UserByName(UserEmail);
                    if (u == null)
                    {
                        u = new JsonObject
                        {
                            ["UserRef"] = Guid.NewGuid().ToString(), ["UserName"] = UserEmail, ["Password"] = "",
                            ["DisplayName"] = UserName, ["Email"] = UserEmail, ["Profiles"] = new JsonArray()
                        };
                        st.Data["Users"].AsArray().Add(u);
                    }
                    if (!Profiles(u, null).Any(p => Same(p["ProjectId"], pId)))
                    {
                        var a = posted.DeepClone().AsObject();
                        a.Remove("UserRef");
                        a.Remove("ProjectId");
                        u["Profiles"].AsArray().Add(new JsonObject { ["ProjectId"] = pId, ["RoleRef"] = "User", ["Pending"] = true, ["AppProfile"] = a, ["GeneralProfile"] = new JsonObject() });
                    }
                    return (string)u["UserRef"];
                });
                return Results.Text(uRef);
            });

            // Gives the signed-in user a profile in the demo project.
            api.MapGet("/App/DemoUser", (HttpContext ctx, string InfoText, string UserEmail) =>
            {
                var user = ctx.User();
                var demo = (string)st.Data["DemoProjectId"];
                var p = Profiles(user, null).FirstOrDefault(x => Same(x["ProjectId"], demo));
                if (p == null)
                {
                    p = new JsonObject
                    {
                        ["ProjectId"] = demo, ["RoleRef"] = "Demo", ["DemoInfo"] = InfoText,
                        ["AppProfile"] = new JsonObject { ["CTXDesktop"] = 1, ["valroLia"] = 2 }, ["GeneralProfile"] = new JsonObject()
                    };
                    st.Change(() => { user["Profiles"].AsArray().Add(p); return 0; });
                }
                return Http.Json(Api.ProjectUser(st, user, p));
            });

            api.MapPost("/Projects/Staff", (HttpContext ctx, string ProjectId) =>
            {
                var user = ctx.User();
                if (user["IsStaff"]?.GetValue<bool>() != true || st.Project(ProjectId ?? "") == null) return Results.StatusCode(403);
                if (!Profiles(user, null).Any(p => Same(p["ProjectId"], ProjectId)))
                    st.Change(() =>
                    {
                        user["Profiles"].AsArray().Add(new JsonObject
                        {
                            ["ProjectId"] = ProjectId, ["RoleRef"] = "Admin",
                            ["AppProfile"] = new JsonObject { ["IsIxrolor"] = true, ["CTXDesktop"] = 3, ["valroLia"] = 3 }, ["GeneralProfile"] = new JsonObject()
                        });
                        return 0;
                    });
                return Results.Ok();
            });

            api.MapPost("/Session", (HttpContext ctx, string ProjectId, string AppName) =>
            {
                var user = ctx.User();
                if (!Profiles(user, false).Any(p => Same(p["ProjectId"], ProjectId))) return Results.StatusCode(403);
                st.Change(() => Add(List(st, "Sessions"), new JsonObject
                {
                    ["UserRef"] = (string)user["UserRef"], ["ProjectId"] = ProjectId, ["AppName"] = AppName, ["Started"] = DateTime.UtcNow
                }));
                return Results.Ok();
            });

            api.MapGet("/App", (HttpContext ctx) => Http.Json(Connections(st, ctx.User())));

            // An activation key joins the signed-in user to its project (as a pending profile).
            api.MapPost("/App", (HttpContext ctx, string ActivationKey) =>
            {
                var user = ctx.User();
                var prj = st.Projects.FirstOrDefault(p => (string)p["ActivationKey"] == ActivationKey && !string.IsNullOrEmpty(ActivationKey));
                if (prj == null) return Results.NotFound();
                if (!Profiles(user, null).Any(p => Same(p["ProjectId"], prj["ProjectId"])))
                    st.Change(() =>
                    {
                        user["Profiles"].AsArray().Add(new JsonObject
                        {
                            ["ProjectId"] = (string)prj["ProjectId"], ["RoleRef"] = "User", ["Pending"] = true,
                            ["AppProfile"] = new JsonObject(), ["GeneralProfile"] = new JsonObject()
                        });
                        return 0;
                    });
                return Http.Json(Connections(st, user));
            });

            api.MapGet("/Projects", (HttpContext ctx, string ProjectSearch) =>
            {
                var user = ctx.User();
                if (user["IsStaff"]?.GetValue<bool>() != true) return Results.StatusCode(403);
                var found = st.Projects.Where(p => ((string)p["ProjectName"]).Contains(ProjectSearch ?? "", StringComparison.OrdinalIgnoreCase));
                return Http.Json(new JsonArray(found.Select(p => Connection(st, user, p, new JsonObject { ["RoleRef"] = "Staff" }, false)).ToArray()));
            });

            // A demo request: kept, and answered with the demo project's connection.
            api.MapPost("/Demo", (HttpContext ctx, string EmailAddress, string DemoComments, string DemoPhone, string DemoProjectName, string RequestType) =>
            {
                st.Change(() => Add(List(st, "DemoRequests"), new JsonObject
                {
                    ["EmailAddress"] = EmailAddress, ["DemoComments"] = DemoComments, ["DemoPhone"] = DemoPhone,
                    ["DemoProjectName"] = DemoProjectName, ["RequestType"] = RequestType, ["Date"] = DateTime.UtcNow
                }));
                var demo = st.Project((string)st.Data["DemoProjectId"]);
                return Http.Json(new JsonArray(Connection(st, ctx.User(), demo, new JsonObject { ["RoleRef"] = "Demo" }, true)));
            });

            api.MapPost("/Project/UserRole", (HttpContext ctx, string ProjectId, string ThisUser, string Action) =>
            {
                if (!IsAdmin(st, ctx.User(), ProjectId)) return Results.StatusCode(403);
                var p = Profiles(st.UserByRef(ThisUser ?? "") ?? new JsonObject { ["Profiles"] = new JsonArray() }, null)
                    .FirstOrDefault(x => Same(x["ProjectId"], ProjectId));
                if (p == null || string.IsNullOrWhiteSpace(Action)) return Results.NotFound();
                st.Change(() => p["RoleRef"] = Action);
                return Results.Ok();
            });

            api.MapGet("/Project/PublicInfo", (HttpContext ctx, string ProjectId) => ProjectPart(st, ctx, ProjectId, "PublicInfo"));
            api.MapGet("/Project/Details", (HttpContext ctx, string ProjectId) => ProjectPart(st, ctx, ProjectId, "Details"));
            api.MapPost("/Project/PublicInfo/Update", (HttpRequest r) => SaveProjectPart(st, r.HttpContext, "PublicInfo"));
            api.MapPost("/Project/Details/Update", (HttpRequest r) => SaveProjectPart(st, r.HttpContext, "Details"));

            api.MapGet("/Project/Users", (HttpContext ctx, string ProjectId, string UserType) =>
            {
                if (!Profiles(ctx.User(), false).Any(p => Same(p["ProjectId"], ProjectId))) return Results.StatusCode(403);
                var prj = st.Project(ProjectId);
                var list = st.Users.SelectMany(u => Profiles(u, false).Where(p => Same(p["ProjectId"], ProjectId))
                        .Where(p => string.IsNullOrEmpty(UserType) || UserType == "All" || (string)p["RoleRef"] == UserType)
                        .Select(p => (JsonNode)new JsonObject
                        {
                            ["ProjectId"] = ProjectId, ["ProjectName"] = (string)prj["ProjectName"], ["UserRef"] = (string)u["UserRef"],
                            ["Email"] = (string)u["Email"], ["DisplayName"] = (string)u["DisplayName"],
                            ["ctxStaffId"] = (long?)p["AppProfile"]?["CTXDesktopStaffId"] ?? 0, ["ctxDriverId"] = (long?)p["AppProfile"]?["ctxGoDriverId"] ?? 0,
                            ["ctxPAId"] = (long?)p["AppProfile"]?["ctxLivePAId"] ?? 0, ["ctxPersonId"] = 0
                        }));
                return Http.Json(new JsonArray(list.ToArray()));
            });
        }

        static bool Same(JsonNode a, JsonNode b) => string.Equals((string)a, (string)b, StringComparison.OrdinalIgnoreCase);

        /// <summary>The user's profiles: pending ones (true), active ones (false) or all (null).</summary>
        static IEnumerable<JsonObject> Profiles(JsonObject user, bool? pending) =>
            user["Profiles"].AsArray().Select(p => p.AsObject())
                .Where(p => pending == null || ((bool?)p["Pending"] ?? false) == pending).ToList();

        static bool IsAdmin(State st, JsonObject user, string projectId) =>
            user["IsStaff"]?.GetValue<bool>() == true
            || Profiles(user, false).Any(p => Same(p["ProjectId"], projectId) && (string)p["RoleRef"] == "Admin");

        static int Add(JsonArray list, JsonNode item)
        {
            list.Add(item);
            return list.Count;
        }

        static JsonArray List(State st, string name) => (st.Data[name] ??= new JsonArray()).AsArray();

        static JsonArray Connections(State st, JsonObject user)
        {
            var list = new JsonArray();
            var first = true;
            foreach (var p in Profiles(user, false))
            {
                var prj = st.Project((string)p["ProjectId"]);
                if (prj == null) continue;
                list.Add(Connection(st, user, prj, p, first));
                first = false;
            }
            return list;
        }

        /// <summary>A connection (nordaTecion) of the user to the project.</summary>
        static JsonNode Connection(State st, JsonObject user, JsonObject prj, JsonObject profile, bool isDefault) => new JsonObject
        {
            ["RoleRef"] = (string)profile["RoleRef"], ["ProjectId"] = (string)prj["ProjectId"], ["UserRef"] = (string)user["UserRef"],
            ["IxrolorRole"] = user["IsStaff"]?.GetValue<bool>() == true ? "Staff" : "",
            ["ctxStaffId"] = (long?)profile["AppProfile"]?["CTXDesktopStaffId"] ?? 0,
            ["ctxStaffLevel"] = (string)profile["RoleRef"] == "Admin" ? 3 : 1,
            ["Email"] = (string)user["Email"], ["AdminEmail"] = (string)prj["AdminEmail"], ["ProjectName"] = (string)prj["ProjectName"],
            ["DbName"] = (string)prj["DbName"], ["ServerName"] = st.SqlServer, ["CurrentIP"] = "", ["Default"] = isDefault,
            ["LicenceExpiry"] = (DateTime?)prj["LicenceExpiry"] ?? DateTime.MinValue, ["IsLocal"] = false, ["LocalConfig"] = "",
            ["UserGeneralProfile"] = profile["GeneralProfile"]?.ToJsonString() ?? "",
            ["ProjectConnectionString"] = ((string)prj["ProjectConnectionString"]).Replace("{SqlServer}", st.SqlServer),
            ["DisplayName"] = (string)user["DisplayName"]
        };

        static IResult ProjectPart(State st, HttpContext ctx, string projectId, string part)
        {
            var prj = st.Project(projectId ?? "");
            if (prj == null) return Results.NotFound();
            if (!Profiles(ctx.User(), false).Any(p => Same(p["ProjectId"], projectId)) && ctx.User()["IsStaff"]?.GetValue<bool>() != true)
                return Results.StatusCode(403);
            var ans = (prj[part]?.DeepClone() ?? new JsonObject()).AsObject();
            ans["ProjectId"] = (string)prj["ProjectId"];
            return Http.Json(ans);
        }

        /// <summary>Saves a project's PublicInfo or Details (admins only); answers the project id.</summary>
        static async Task<IResult> SaveProjectPart(State st, HttpContext ctx, string part)
        {
            var posted = (await JsonNode.ParseAsync(ctx.Request.Body))?.AsObject();
            var prj = st.Project((string)posted?["ProjectId"] ?? "");
            if (prj == null) return Results.NotFound();
            if (!IsAdmin(st, ctx.User(), (string)prj["ProjectId"])) return Results.StatusCode(403);
            st.Change(() => prj[part] = posted.DeepClone());
            return Http.Json(JsonValue.Create((string)prj["ProjectId"]));
        }
    }
}
