// Part of the web stand-in (see Program.cs): QuickBooks Online as the Intuit SDK stand-in
// (stubs/Intuit.Ipp) reaches it. The OAuth 2 server (the consent page /connect/oauth2, the token
// and revoke endpoints /oauth2/v1/tokens/*; the apps are the client id/secret pairs of data.json's
// general configurations), the vendor's redirect service (/qbo/redirect: writes the
// QuickBooksConfig row the program's wizard polls for into the project's database), and the
// company API under /qbo/v3/company/{realm} (add an entity; "select * from X [where F = 'v']"),
// one store per realm in the state's "qbo" folder, a new realm starting from qbo-seed.json.
using System.Collections.Concurrent;
using System.Net;
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using Microsoft.Data.SqlClient;

namespace WebApi
{
    static class Qbo
    {
        record Grant(string ClientId, string Redirect, string Realm, DateTime Expires);
        static readonly ConcurrentDictionary<string, Grant> codes = new();
        static readonly object gate = new object();
        static readonly string[] entities = { "CompanyInfo", "Customer", "Item", "Class", "TaxCode", "Term", "Invoice", "CreditMemo" };

        public static void Map(WebApplication app, State st)
        {
            var dir = Path.Combine(st.Dir, "qbo");
            var realm = (string)st.Data["QboRealmId"];

            app.MapGet("/connect/oauth2", (HttpRequest r) =>
            {
                var q = r.Query.ToDictionary(k => k.Key, k => k.Value.ToString());
                // Unlike the QuickBooks Online authorization server, this stub does not match
                // redirect_uri against the URIs registered for the app. There is also no sign-in
                // or company choice: every grant gets the single realm from data.json's
                // QboRealmId.
                if (App(st, q.GetValueOrDefault("client_id")) == null || string.IsNullOrEmpty(q.GetValueOrDefault("redirect_uri")))
                    return Results.Content("<html><body>Unknown app or redirect.</body></html>", "text/html", null, 400);
                var company = (string)Store(dir, realm)["CompanyInfo"][0]["CompanyName"];
                var keep = string.Concat(q.Select(p => $"<input type=\"hidden\" name=\"{WebUtility.HtmlEncode(p.Key)}\" value=\"{WebUtility.HtmlEncode(p.Value)}\"/>"));
                return Results.Content($"<html><head><title>Connect to QuickBooks</title></head><body><h2>Connect {WebUtility.HtmlEncode(company)}</h2>" +
                    $"<p>The app asks for: {WebUtility.HtmlEncode(q.GetValueOrDefault("scope"))}</p><form method=\"post\">{keep}" +
                    "<button type=\"submit\" name=\"action\" value=\"connect\">Connect</button> " +
                    "<button type=\"submit\" name=\"action\" value=\"cancel\">Cancel</button></form></body></html>", "text/html");
            });

            app.MapPost("/connect/oauth2", async (HttpRequest r) =>
            {
                var f = await r.ReadFormAsync();
                string redirect = f["redirect_uri"], clientId = f["client_id"], state = f["state"];
                if (App(st, clientId) == null || string.IsNullOrEmpty(redirect))
                    return Results.Content("<html><body>Unknown app or redirect.</body></html>", "text/html", null, 400);
                var sep = redirect.Contains('?') ? "&" : "?";
                if (f["action"] != "connect")
                    return Results.Redirect($"{redirect}{sep}error=access_denied&state={Uri.EscapeDataString(state ?? "")}");
                var code = "AB" + Guid.NewGuid().ToString("N");
                codes[code] = new Grant(clientId, redirect, realm, DateTime.UtcNow.AddMinutes(10));
                return Results.Redirect($"{redirect}{sep}code={code}&state={Uri.EscapeDataString(state ?? "")}&realmId={realm}");
            });

            app.MapPost("/oauth2/v1/tokens/bearer", async (HttpRequest r) =>
            {
                var clientId = BasicClient(st, r);
                if (clientId == null) return Error(401, "invalid_client");
                var f = await r.ReadFormAsync();
                string gid, grantRealm;
                switch ((string)f["grant_type"])
                {
                    case "authorization_code":
                        if (!codes.TryRemove((string)f["code"] ?? "", out var g) || g.Expires < DateTime.UtcNow || g.ClientId != clientId || g.Redirect != f["redirect_uri"])
                            return Error(400, "invalid_grant");
                        gid = Guid.NewGuid().ToString("N");
                        grantRealm = g.Realm;
                        break;
                    case "refresh_token":
                        var rt = Valid(st, (string)f["refresh_token"], "qbo-refresh");
                        if (rt == null || (string)rt["aud"] != clientId) return Error(400, "invalid_grant");
                        gid = (string)rt["gid"];
                        grantRealm = (string)rt["realm"];
                        break;
                    default:
                        return Error(400, "unsupported_grant_type");
                }
                long now = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
                JsonObject Tok(string use, long life) => new JsonObject
                {
                    ["token_use"] = use, ["aud"] = clientId, ["realm"] = grantRealm, ["gid"] = gid,
                    ["jti"] = Guid.NewGuid().ToString("N"), ["iat"] = now, ["exp"] = now + life
                };
                return Http.Json(new JsonObject
                {
                    ["token_type"] = "bearer", ["access_token"] = st.MakeToken(Tok("qbo-access", 3600)), ["expires_in"] = 3600,
                    ["refresh_token"] = st.MakeToken(Tok("qbo-refresh", 8726400)), ["x_refresh_token_expires_in"] = 8726400
                });
            });

            app.MapPost("/oauth2/v1/tokens/revoke", async (HttpRequest r) =>
            {
                var clientId = BasicClient(st, r);
                if (clientId == null) return Error(401, "invalid_client");
                var body = await JsonNode.ParseAsync(r.Body);
                var tok = st.ReadToken((string)body?["token"] ?? "");
                if (tok == null || (string)tok["aud"] != clientId) return Error(400, "invalid_token");
                st.Change(() =>
                {
                    (st.Data["QboRevoked"] ??= new JsonArray()).AsArray().Add((string)tok["gid"]);
                    return 0;
                });
                return Results.Ok();
            });

            app.MapGet("/qbo/redirect", async (string code, string state, string realmId) =>
            {
                var prj = st.Project(state ?? "");
                if (prj == null || string.IsNullOrEmpty(code) || string.IsNullOrEmpty(realmId))
                    return Results.Content("<html><body>The connection could not be completed: unknown project.</body></html>", "text/html", null, 400);
                await using var con = new SqlConnection(((string)prj["ProjectConnectionString"]).Replace("{SqlServer}", st.SqlServer));
                await con.OpenAsync();
                var up = new SqlCommand("UPDATE QuickBooksConfig SET ProjectToken = @state, LastCode = @code, LastEdit = GETDATE() WHERE ProjectRealm = @realm", con);
                up.Parameters.AddWithValue("@state", state);
                up.Parameters.AddWithValue("@code", code);
                up.Parameters.AddWithValue("@realm", realmId);
                if (await up.ExecuteNonQueryAsync() < 1)
                {
                    var ins = new SqlCommand("INSERT INTO QuickBooksConfig (ProjectRealm, ProjectToken, LastCode, DateCreated, LastEdit) VALUES (@realm, @state, @code, GETDATE(), GETDATE())", con);
                    ins.Parameters.AddWithValue("@state", state);
                    ins.Parameters.AddWithValue("@code", code);
                    ins.Parameters.AddWithValue("@realm", realmId);
                    await ins.ExecuteNonQueryAsync();
                }
                return Results.Content("<html><body>Your QuickBooks company is connected. You can close this window.</body></html>", "text/html");
            });

            var company = app.MapGroup("/qbo/v3/company/{realm}");
            company.AddEndpointFilter(async (ctx, next) =>
            {
                var h = ctx.HttpContext.Request.Headers.Authorization.ToString();
                var tok = h.StartsWith("Bearer ") ? Valid(st, h.Substring(7), "qbo-access") : null;
                if (tok == null || (string)tok["realm"] != (string)ctx.HttpContext.Request.RouteValues["realm"])
                    return Fault(401, "AuthenticationFailed", "AuthenticationFailed", "Token expired or not valid", "3200");
                return await next(ctx);
            });

            company.MapGet("/query", (string realm, string query) =>
            {
                // This stub parses only "select * from X" with at most one equality test, compares
                // without regard to case and returns every match in one response. QuickBooks
                // Online's query language also takes field lists, other operators, ORDERBY and
                // STARTPOSITION/MAXRESULTS, and it limits how many rows one response holds.
                var m = Regex.Match(query ?? "", @"^\s*select\s+\*\s+from\s+(\w+)(?:\s+where\s+(\w+)\s*=\s*'((?:\\'|[^'])*)')?\s*$", RegexOptions.IgnoreCase);
                var name = m.Success ? entities.FirstOrDefault(e => e.Equals(m.Groups[1].Value, StringComparison.OrdinalIgnoreCase)) : null;
                if (name == null) return Fault(400, "ValidationFault", "QueryParserError", "Error parsing query", "4000");
                lock (gate)
                {
                    var rows = Store(dir, realm)[name]?.AsArray().Select(e => e.DeepClone()) ?? Enumerable.Empty<JsonNode>();
                    if (m.Groups[2].Success)
                    {
                        var value = m.Groups[3].Value.Replace("\\'", "'");
                        rows = rows.Where(e => string.Equals(e[Field(e, m.Groups[2].Value)]?.ToString(), value, StringComparison.OrdinalIgnoreCase));
                    }
                    var list = rows.ToArray();
                    var resp = new JsonObject();
                    if (list.Length > 0)
                    {
                        resp[name] = new JsonArray(list);
                        resp["startPosition"] = 1;
                        resp["maxResults"] = list.Length;
                    }
                    return Http.Json(new JsonObject { ["QueryResponse"] = resp, ["time"] = DateTime.UtcNow });
                }
            });

            // Every POST here adds a new entity with a fresh Id, even when the body already
            // carries an Id and SyncToken. QuickBooks Online treats such a body as an update or
            // sparse update of the existing entity.
            company.MapPost("/{entity}", async (HttpRequest r, string realm, string entity) =>
            {
                var name = entities.FirstOrDefault(e => e.Equals(entity, StringComparison.OrdinalIgnoreCase));
                if (name == null) return Fault(400, "ValidationFault", "Unsupported Operation", $"Operation {entity} is not supported", "500");
                var item = (await JsonNode.ParseAsync(r.Body))?.AsObject();
                if (item == null) return Fault(400, "ValidationFault", "Request has invalid or unsupported property", "No entity sent", "2010");
                lock (gate)
                {
                    var store = Store(dir, realm);
                    var rows = (store[name] ??= new JsonArray()).AsArray();
                    // Entities other than Customer, Invoice and CreditMemo are stored exactly as
                    // sent, without the required-field checks QuickBooks Online applies to them.
                    if (name == "Customer")
                    {
                        var display = (string)item["DisplayName"];
                        if (string.IsNullOrWhiteSpace(display)) return Fault(400, "ValidationFault", "Required param missing", "DisplayName is required", "2020");
                        // The duplicate-name check here covers customers only. QuickBooks Online
                        // also rejects a display name that a vendor or employee already uses.
                        if (rows.Any(c => string.Equals((string)c["DisplayName"], display, StringComparison.OrdinalIgnoreCase)))
                            return Fault(400, "ValidationFault", "Duplicate Name Exists Error", $"The name supplied already exists. : {display}", "6240");
                    }
                    if (name is "Invoice" or "CreditMemo")
                    {
                        var lines = item["Line"]?.AsArray();
                        if (!Has(store, "Customer", (string)item["CustomerRef"]?["value"]))
                            return Fault(400, "ValidationFault", "Invalid Reference Id", "Invalid Reference Id : Customer", "2500");
                        if (lines == null || lines.Count == 0)
                            return Fault(400, "ValidationFault", "Required param missing", "Line is required", "2020");
                        if (lines.Any(l => !Has(store, "Item", (string)l["SalesItemLineDetail"]?["ItemRef"]?["value"])))
                            return Fault(400, "ValidationFault", "Invalid Reference Id", "Invalid Reference Id : Item", "2500");
                        // TotalAmt is only the sum of the lines' Amount values, with no tax
                        // computed, whereas QuickBooks Online works tax into the total. DocNumber
                        // is this entity's row count plus 1001, so Invoice and CreditMemo are
                        // numbered separately.
                        item["TotalAmt"] = lines.Sum(l => (decimal?)l["Amount"] ?? 0);
                        item["DocNumber"] = (rows.Count + 1001).ToString();
                    }
                    var next = ((int?)store["NextId"] ?? 1);
                    store["NextId"] = next + 1;
                    item["Id"] = next.ToString();
                    item["SyncToken"] = "0";
                    item["MetaData"] = new JsonObject { ["CreateTime"] = DateTime.UtcNow, ["LastUpdatedTime"] = DateTime.UtcNow };
                    rows.Add(item);
                    File.WriteAllText(Path.Combine(dir, Path.GetFileName(realm) + ".json"), store.ToJsonString());
                    return Http.Json(new JsonObject { [name] = item.DeepClone(), ["time"] = DateTime.UtcNow });
                }
            });
        }

        /// <summary>The QuickBooks configuration whose client id this is, or null.</summary>
        static JsonNode App(State st, string clientId) =>
            st.Data["GeneralConfigs"].AsObject().Select(c => c.Value).FirstOrDefault(c => c["ClientId"] != null && (string)c["ClientId"] == clientId);

        /// <summary>The client id of the request's Basic credentials when they name a known app, else null.</summary>
        static string BasicClient(State st, HttpRequest r)
        {
            try
            {
                var h = r.Headers.Authorization.ToString();
                if (!h.StartsWith("Basic ")) return null;
                var pair = Encoding.UTF8.GetString(Convert.FromBase64String(h.Substring(6))).Split(':', 2);
                var app = App(st, pair[0]);
                return app != null && (string)app["ClientSecret"] == pair[1] ? pair[0] : null;
            }
            catch (FormatException)
            {
                return null;
            }
        }

        /// <summary>The claims of an unexpired, unrevoked QuickBooks token of the given use, else null.</summary>
        static JsonObject Valid(State st, string token, string use)
        {
            var t = st.ReadToken(token ?? "");
            if (t == null || (string)t["token_use"] != use) return null;
            var revoked = st.Data["QboRevoked"]?.AsArray().Any(g => (string)g == (string)t["gid"]) ?? false;
            return revoked ? null : t;
        }

        /// <summary>The realm's company store, made from qbo-seed.json the first time.</summary>
        static JsonObject Store(string dir, string realm)
        {
            lock (gate)
            {
                var file = Path.Combine(dir, Path.GetFileName(realm) + ".json");
                if (!File.Exists(file))
                {
                    Directory.CreateDirectory(dir);
                    File.Copy(Path.Combine(AppContext.BaseDirectory, "qbo-seed.json"), file);
                }
                return JsonNode.Parse(File.ReadAllText(file)).AsObject();
            }
        }

        static bool Has(JsonObject store, string name, string id) => id != null && (store[name]?.AsArray().Any(e => (string)e["Id"] == id) ?? false);

        /// <summary>The entity's property named like field, ignoring case.</summary>
        static string Field(JsonNode e, string field) => e.AsObject().Select(p => p.Key).FirstOrDefault(k => k.Equals(field, StringComparison.OrdinalIgnoreCase)) ?? field;

        static IResult Error(int status, string error) =>
            Results.Content(new JsonObject { ["error"] = error }.ToJsonString(), "application/json", null, status);

        static IResult Fault(int status, string type, string message, string detail, string code) =>
            Results.Content(new JsonObject
            {
                ["Fault"] = new JsonObject
                {
                    ["Error"] = new JsonArray(new JsonObject { ["Message"] = message, ["Detail"] = detail, ["code"] = code }),
                    ["type"] = type
                },
                ["time"] = DateTime.UtcNow
            }.ToJsonString(), "application/json", null, status);
    }
}
