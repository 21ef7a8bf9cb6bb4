// Part of the web stand-in (see Program.cs): the live messaging service nordaTec's
// galretiaGoSignalRService uses. The negotiate call (/api/GoLive/Negotiate, headers ProjectId and
// ProjectRef) hands out the hub's address (/golive/hub, an ASP.NET Core SignalR hub raising
// "newMessage") and a token for it; the other /api/GoLive calls send user and system messages,
// add to and remove from groups, list the hub's users, the message history and the cached
// (system) messages. Messages and group members are kept in memory.
using System.Collections.Concurrent;
using System.Text.Json.Nodes;
using Microsoft.AspNetCore.SignalR;

namespace WebApi
{
    class GoLiveHub : Hub
    {
        internal static State St;
        internal static readonly ConcurrentDictionary<string, JsonObject> Online = new();

        public override async Task OnConnectedAsync()
        {
            var http = Context.GetHttpContext();
            string token = http.Request.Query["access_token"];
            var h = http.Request.Headers.Authorization.ToString();
            if (string.IsNullOrEmpty(token) && h.StartsWith("Bearer ")) token = h.Substring(7);
            var claims = St.ReadToken(token ?? "");
            var user = (string)claims?["token_use"] == "golive" ? St.UserByRef((string)claims["sub"]) : null;
            if (user == null)
            {
                Context.Abort();
                return;
            }
            string uRef = (string)user["UserRef"], project = (string)claims["project"];
            Online[Context.ConnectionId] = new JsonObject
            {
                ["UserRef"] = uRef, ["HubName"] = (string)claims["hub"], ["Arrived"] = DateTime.UtcNow, ["ProjectId"] = project,
                ["DisplayName"] = (string)user["DisplayName"], ["IsOnline"] = true, ["App"] = (string)claims["app"]
            };
            await Groups.AddToGroupAsync(Context.ConnectionId, "p:" + project);
            await Groups.AddToGroupAsync(Context.ConnectionId, "u:" + uRef);
            foreach (var g in GoLive.GroupsOf(project, uRef)) await Groups.AddToGroupAsync(Context.ConnectionId, $"g:{project}:{g}");
            await base.OnConnectedAsync();
        }

        public override Task OnDisconnectedAsync(Exception exception)
        {
            Online.TryRemove(Context.ConnectionId, out _);
            return base.OnDisconnectedAsync(exception);
        }
    }

    static class GoLive
    {
        static readonly object gate = new object();
        static readonly Dictionary<string, HashSet<string>> members = new();   // "project:group" -> user refs
        static readonly List<JsonObject> history = new();
        static readonly List<(string Group, JsonObject Msg)> cache = new();

        internal static IEnumerable<string> GroupsOf(string project, string uRef)
        {
            lock (gate) return members.Where(m => m.Key.StartsWith(project + ":") && m.Value.Contains(uRef)).Select(m => m.Key.Substring(project.Length + 1)).ToList();
        }

        public static void Map(WebApplication app, State st)
        {
            GoLiveHub.St = st;
            app.MapHub<GoLiveHub>("/golive/hub");
            var g = app.MapGroup("/api/GoLive");

            g.MapGet("/Negotiate", (HttpContext ctx) =>
            {
                var project = Header(ctx, "ProjectId");
                if (!Member(st, ctx, project)) return Results.StatusCode(403);
                var hub = Header(ctx, "ProjectRef");
                long now = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
                var token = st.MakeToken(new JsonObject
                {
                    ["token_use"] = "golive", ["sub"] = (string)ctx.User()["UserRef"], ["project"] = project, ["hub"] = hub,
                    ["app"] = Header(ctx, "AppName"), ["iat"] = now, ["exp"] = now + st.Lifetime * 60
                });
                return Http.Json(new JsonObject { ["Url"] = $"{ctx.Request.BaseUrl()}/golive/hub?hub={Uri.EscapeDataString(hub)}", ["AccessToken"] = token });
            });

            g.MapPost("/SendMessage", async (HttpContext ctx, IHubContext<GoLiveHub> hub) =>
            {
                var (project, msg) = await Message(st, ctx);
                if (msg == null) return Results.StatusCode(403);
                var to = (string)msg["touserref"];
                var target = string.IsNullOrEmpty(to) ? hub.Clients.Group("p:" + project) : hub.Clients.Groups("u:" + to, $"g:{project}:{to}");
                await target.SendAsync("newMessage", msg);
                return Http.Json(msg);
            });

            g.MapPost("/SendSystemMessage", async (HttpContext ctx, IHubContext<GoLiveHub> hub) =>
            {
                var (project, msg) = await Message(st, ctx);
                if (msg == null) return Results.StatusCode(403);
                lock (gate) cache.Add((Header(ctx, "ProjectRef"), msg));
                await hub.Clients.Group("p:" + project).SendAsync("newMessage", msg);
                return Http.Json(msg);
            });

            g.MapPost("/AddToGroup", async (HttpContext ctx, IHubContext<GoLiveHub> hub) => await Membership(st, ctx, hub, true));
            g.MapPost("/RemoveFromGroup", async (HttpContext ctx, IHubContext<GoLiveHub> hub) => await Membership(st, ctx, hub, false));

            g.MapGet("/CurrentUsers", (HttpContext ctx, string ProjectId) =>
            {
                if (!Member(st, ctx, ProjectId)) return Results.StatusCode(403);
                var users = GoLiveHub.Online.Values.Where(u => (string)u["ProjectId"] == ProjectId)
                    .GroupBy(u => (string)u["UserRef"]).Select(x => x.First().DeepClone()).ToArray();
                return Http.Json(new JsonArray(users));
            });

            g.MapGet("/AllUsers", (HttpContext ctx, string ProjectId) =>
            {
                if (!Member(st, ctx, ProjectId)) return Results.StatusCode(403);
                var online = GoLiveHub.Online.Values.Where(u => (string)u["ProjectId"] == ProjectId).Select(u => (string)u["UserRef"]).ToHashSet();
                var users = st.Users.Where(u => u["Profiles"].AsArray().Any(p => (string)p["ProjectId"] == ProjectId && !((bool?)p["Pending"] ?? false)))
                    .Select(u => (JsonNode)new JsonObject
                    {
                        ["UserRef"] = (string)u["UserRef"], ["ProjectId"] = ProjectId, ["DisplayName"] = (string)u["DisplayName"],
                        ["IsOnline"] = online.Contains((string)u["UserRef"])
                    }).ToArray();
                return Http.Json(new JsonArray(users));
            });

            g.MapGet("/MessageHistory", (HttpContext ctx, string ProjectId, DateTime StartDate) =>
            {
                if (!Member(st, ctx, ProjectId)) return Results.StatusCode(403);
                lock (gate)
                    return Http.Json(new JsonArray(history.Where(m => (string)m["projectid"] == ProjectId && (DateTime)m["sent"] >= StartDate)
                        .Select(m => m.DeepClone()).ToArray()));
            });

            g.MapGet("/CachedMessages", (HttpContext ctx, string ProjectId, string GroupName) =>
            {
                if (!Member(st, ctx, ProjectId)) return Results.StatusCode(403);
                lock (gate)
                    return Http.Json(new JsonArray(cache.Where(c => (string)c.Msg["projectid"] == ProjectId && (GroupName == null || c.Group == GroupName))
                        .Select(c => c.Msg.DeepClone()).ToArray()));
            });

            g.MapGet("/ClearCachedMessages", (HttpContext ctx, string ProjectId, string GroupName, string MessageName) =>
            {
                if (!Member(st, ctx, ProjectId)) return Results.StatusCode(403);
                lock (gate)
                    cache.RemoveAll(c => (string)c.Msg["projectid"] == ProjectId && c.Group == GroupName
                                         && (MessageName == null || (string)c.Msg["messagename"] == MessageName));
                return Results.Ok();
            });
        }

        static string Header(HttpContext ctx, string name) => ctx.Request.Headers[name].ToString();

        static bool Member(State st, HttpContext ctx, string project) =>
            !string.IsNullOrEmpty(project) && ctx.User()["Profiles"].AsArray().Any(p => (string)p["ProjectId"] == project && !((bool?)p["Pending"] ?? false));

        /// <summary>The posted message, stamped with its sender, project and time (the library's lower-case wire names) and kept in the history;
        /// null when the caller is no member of the project.</summary>
        static async Task<(string, JsonObject)> Message(State st, HttpContext ctx)
        {
            var project = Header(ctx, "ProjectId");
            var msg = (await JsonNode.ParseAsync(ctx.Request.Body))?.AsObject();
            if (msg == null || !Member(st, ctx, project)) return (project, null);
            msg["projectid"] = project;
            msg["fromuserref"] = (string)ctx.User()["UserRef"];
            msg["fromname"] = (string)ctx.User()["DisplayName"];
            msg["sent"] = DateTime.UtcNow;
            lock (gate) history.Add(msg);
            return (project, msg);
        }

        static async Task<IResult> Membership(State st, HttpContext ctx, IHubContext<GoLiveHub> hub, bool join)
        {
            var project = Header(ctx, "ProjectId");
            var group = (await new StreamReader(ctx.Request.Body).ReadToEndAsync()).Trim();
            if (group.Length == 0 || !Member(st, ctx, project)) return Results.StatusCode(403);
            var uRef = (string)ctx.User()["UserRef"];
            lock (gate)
            {
                if (!members.TryGetValue(project + ":" + group, out var set)) members[project + ":" + group] = set = new HashSet<string>();
                if (join) set.Add(uRef); else set.Remove(uRef);
            }
            foreach (var c in GoLiveHub.Online.Where(o => (string)o.Value["UserRef"] == uRef && (string)o.Value["ProjectId"] == project).Select(o => o.Key))
            {
                if (join) await hub.Groups.AddToGroupAsync(c, $"g:{project}:{group}");
                else await hub.Groups.RemoveFromGroupAsync(c, $"g:{project}:{group}");
            }
            return Results.Ok();
        }
    }
}
