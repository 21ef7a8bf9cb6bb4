// Part of the web stand-in (see Program.cs): sign-in as MSAL uses it, for Azure AD B2C (authority
// https://{host}/tfp/{tenant}/{policy}; the policies whose name holds "reset" set a new password,
// those holding "edit" change the name) and for Entra ID (authority https://{host}/{tenant}, the
// Microsoft 365 sign-in, with the instance discovery MSAL asks for). Each serves the OpenID
// discovery document, the authorize page and the token endpoint (authorization code with PKCE,
// refresh_token). Tokens are HS256 JWTs carrying the claims the real ID tokens carry; client_info
// names the account as each service does (B2C: "{oid}-{policy}").
using System.Collections.Concurrent;
using System.Net;
using System.Text.Json.Nodes;

namespace WebApi
{
    static class SignIn
    {
        record Grant(string UserRef, string ClientId, string Redirect, string Challenge, string Scope, string Nonce, DateTime Expires);
        static readonly ConcurrentDictionary<string, Grant> codes = new();

        /// <summary>The policy of a B2C request; null for Entra ID.</summary>
        static string Policy(HttpRequest r) => (string)r.RouteValues["policy"];

        /// <summary>Whether the client id is registered: with a B2C configuration, or with the Entra tenant
        /// the request names (its id, its domain, or "organizations"/"common").</summary>
        static bool KnownClient(State st, HttpRequest r, string clientId)
        {
            if (Policy(r) != null) return st.Data["B2CConfigs"].AsObject().Any(c => (string)c.Value["ClientId"] == clientId);
            var entra = st.Data["Entra"];
            var tenant = ((string)r.RouteValues["tenant"]).ToLowerInvariant();
            return (tenant == (string)entra["TenantId"] || tenant == (string)entra["Domain"] || tenant is "organizations" or "common")
                   && entra["ClientIds"].AsArray().Any(c => (string)c == clientId);
        }

        public static void Map(WebApplication app, State st)
        {
            MapFlow(app.MapGroup("/tfp/{tenant}/{policy}"), st);
            MapFlow(app.MapGroup("/{tenant}"), st);

            // MSAL's instance discovery for an Entra ID authority on an unknown host.
            app.MapGet("/common/discovery/instance", (HttpRequest r) => Http.Json(new JsonObject
            {
                ["tenant_discovery_endpoint"] = $"{r.BaseUrl()}/common/v2.0/.well-known/openid-configuration",
                ["api-version"] = "1.1",
                ["metadata"] = new JsonArray(new JsonObject
                {
                    ["preferred_network"] = r.Host.ToString(), ["preferred_cache"] = r.Host.ToString(),
                    ["aliases"] = new JsonArray(r.Host.ToString())
                })
            }));
        }

        static void MapFlow(RouteGroupBuilder g, State st)
        {
            g.MapGet("/v2.0/.well-known/openid-configuration", (HttpRequest r) =>
            {
                var auth = r.BaseUrl() + r.Path.Value.Substring(0, r.Path.Value.IndexOf("/v2.0/"));
                // The document names HS256 and gives no jwks_uri, because the tokens are signed
                // with a shared key. The real B2C and Entra ID documents publish RS256 signing
                // keys at jwks_uri.
                return Http.Json(new JsonObject
                {
                    ["issuer"] = $"{r.BaseUrl()}/{TenantId(st, r)}/v2.0/",
                    ["authorization_endpoint"] = auth + "/oauth2/v2.0/authorize",
                    ["token_endpoint"] = auth + "/oauth2/v2.0/token",
                    ["end_session_endpoint"] = auth + "/oauth2/v2.0/logout",
                    ["response_modes_supported"] = new JsonArray("query", "fragment", "form_post"),
                    ["response_types_supported"] = new JsonArray("code", "id_token", "code id_token"),
                    ["scopes_supported"] = new JsonArray("openid", "offline_access"),
                    ["subject_types_supported"] = new JsonArray("pairwise"),
                    ["id_token_signing_alg_values_supported"] = new JsonArray("HS256"),
                    ["token_endpoint_auth_methods_supported"] = new JsonArray("none"),
                    ["claims_supported"] = new JsonArray("sub", "oid", "tid", "name", "given_name", "family_name", "emails", "preferred_username", "tfp", "nonce")
                });
            });

            g.MapGet("/oauth2/v2.0/authorize", (HttpRequest r) =>
            {
                var q = r.Query.ToDictionary(k => k.Key, k => k.Value.ToString());
                // redirect_uri only has to be present here. It is not matched against the app's
                // registered reply URLs, as both B2C and Entra ID do.
                if (!KnownClient(st, r, q.GetValueOrDefault("client_id")) || string.IsNullOrEmpty(q.GetValueOrDefault("redirect_uri")))
                    return Results.Content("<html><body>Unknown client or redirect.</body></html>", "text/html", null, 400);
                return Page(q, Policy(r), "");
            });

            g.MapPost("/oauth2/v2.0/authorize", async (HttpRequest r) =>
            {
                var policy = Policy(r);
                var form = await r.ReadFormAsync();
                var q = form.ToDictionary(k => k.Key, k => k.Value.ToString());
                var redirect = q.GetValueOrDefault("redirect_uri");
                if (!KnownClient(st, r, q.GetValueOrDefault("client_id")) || string.IsNullOrEmpty(redirect))
                    return Results.Content("<html><body>Unknown client or redirect.</body></html>", "text/html", null, 400);
                var state = q.GetValueOrDefault("state") ?? "";
                var action = q.GetValueOrDefault("action");
                if (action == "cancel")
                    return Reply(q, new() { ["error"] = "access_denied", ["error_description"] = "AADB2C90091: The user has cancelled entering self-asserted information.", ["state"] = state });
                if (action == "forgot")
                    return Reply(q, new() { ["error"] = "access_denied", ["error_description"] = "AADB2C90118: The user has forgotten their password.", ["state"] = state });

                var user = st.UserByName(q.GetValueOrDefault("username") ?? "");
                var pwd = q.GetValueOrDefault("password") ?? "";
                if (Is(policy, "reset"))
                {
                    // A reset here needs only a known user name and a non-empty new password.
                    // B2C's reset flow first verifies the account with a code sent by e-mail.
                    if (user == null || pwd.Length == 0) return Page(q, policy, "Unknown account or empty password.");
                    st.Change(() => user["Password"] = pwd);
                }
                else
                {
                    if (user == null || string.IsNullOrEmpty((string)user["Password"]) || (string)user["Password"] != pwd)
                        return Page(q, policy, "Your password is incorrect.");
                    if (Is(policy, "edit"))
                    {
                        st.Change(() =>
                        {
                            foreach (var f in new[] { "DisplayName", "FirstName", "Surname" })
                                if (!string.IsNullOrWhiteSpace(q.GetValueOrDefault(f))) user[f] = q[f].Trim();
                            return 0;
                        });
                    }
                }
                var code = Guid.NewGuid().ToString("N");
                codes[code] = new Grant((string)user["UserRef"], q["client_id"], redirect, q.GetValueOrDefault("code_challenge"),
                                        q.GetValueOrDefault("scope") ?? "openid", q.GetValueOrDefault("nonce"), DateTime.UtcNow.AddMinutes(10));
                return Reply(q, new() { ["code"] = code, ["state"] = state });
            });

            g.MapPost("/oauth2/v2.0/token", async (HttpRequest r) =>
            {
                var f = await r.ReadFormAsync();
                string clientId = f["client_id"];
                if (!KnownClient(st, r, clientId)) return Error("unauthorized_client", "AADB2C90051: unknown client id.");
                JsonObject user;
                string scope, nonce = null;
                switch ((string)f["grant_type"])
                {
                    case "authorization_code":
                        if (!codes.TryRemove((string)f["code"] ?? "", out var gr) || gr.Expires < DateTime.UtcNow)
                            return Error("invalid_grant", "AADB2C90080: The provided grant has expired or is not valid.");
                        if (gr.ClientId != clientId || gr.Redirect != f["redirect_uri"])
                            return Error("invalid_grant", "AADB2C90083: The client id or redirect uri does not match the grant.");
                        // code_challenge_method is never stored or read, so every challenge is
                        // compared through State.Sha256. The real services also honour the plain
                        // method when a client sends it.
                        if (gr.Challenge != null && State.Sha256(f["code_verifier"].ToString()) != gr.Challenge)
                            return Error("invalid_grant", "AADB2C90183: The code verifier does not match the code challenge.");
                        user = st.UserByRef(gr.UserRef);
                        scope = f.ContainsKey("scope") ? f["scope"].ToString() : gr.Scope;
                        nonce = gr.Nonce;
                        break;
                    case "refresh_token":
                        var rt = st.ReadToken(f["refresh_token"].ToString());
                        if (rt == null || (string)rt["token_use"] != "refresh" || (string)rt["aud"] != clientId)
                            return Error("invalid_grant", "AADB2C90080: The provided grant has expired. Please re-authenticate and try again.");
                        user = st.UserByRef((string)rt["sub"]);
                        scope = f.ContainsKey("scope") ? f["scope"].ToString() : (string)rt["scope"];
                        break;
                    default:
                        return Error("unsupported_grant_type", "AADB2C90086: The supplied grant_type is not supported.");
                }
                if (user == null) return Error("invalid_grant", "AADB2C99002: This user does not exist.");
                return Http.Json(Issue(st, r, user, clientId, scope, nonce));
            });
        }

        static string TenantId(State st, HttpRequest r) => Policy(r) != null ? (string)st.Data["TenantId"] : (string)st.Data["Entra"]["TenantId"];

        static bool Is(string policy, string kind) => policy != null && policy.Contains(kind, StringComparison.OrdinalIgnoreCase);

        static IResult Error(string error, string description) =>
            Results.Content(new JsonObject { ["error"] = error, ["error_description"] = description }.ToJsonString(), "application/json", null, 400);

        static JsonObject Issue(State st, HttpRequest r, JsonObject user, string clientId, string scope, string nonce)
        {
            var policy = Policy(r);
            long now = DateTimeOffset.UtcNow.ToUnixTimeSeconds(), life = st.Lifetime * 60;
            string tid = TenantId(st, r), uRef = (string)user["UserRef"];
            JsonObject Claims(string use, string aud)
            {
                var c = new JsonObject
                {
                    ["exp"] = now + life, ["nbf"] = now, ["ver"] = policy != null ? "1.0" : "2.0",
                    ["iss"] = $"{r.BaseUrl()}/{tid}/v2.0/", ["sub"] = uRef, ["aud"] = aud,
                    ["iat"] = now, ["auth_time"] = now, ["oid"] = uRef, ["tid"] = tid,
                    ["name"] = (string)user["DisplayName"], ["given_name"] = (string)user["FirstName"],
                    ["family_name"] = (string)user["Surname"], ["token_use"] = use
                };
                if (policy != null)
                {
                    c["emails"] = new JsonArray((string)user["Email"]);
                    c["tfp"] = policy;
                }
                else
                {
                    c["preferred_username"] = (string)user["Email"];
                    c["upn"] = (string)user["Email"];
                }
                return c;
            }
            var id = Claims("id", clientId);
            if (nonce != null) id["nonce"] = nonce;
            // For Entra ID the access token's audience is always Microsoft Graph, whatever
            // resource the scope names, and scp gets the requested scope string as sent, openid
            // and offline_access included. Entra ID sets aud from the requested resource and lists
            // only that resource's scopes, without prefixes, in scp.
            var access = Claims("access", policy != null ? clientId : "https://graph.microsoft.com");
            access["scp"] = scope;
            var refresh = new JsonObject
            {
                ["sub"] = uRef, ["aud"] = clientId, ["scope"] = scope, ["token_use"] = "refresh",
                ["jti"] = Guid.NewGuid().ToString(), ["iat"] = now, ["exp"] = now + 14 * 86400
            };
            var uid = policy != null ? $"{uRef}-{policy.ToLowerInvariant()}" : uRef;
            return new JsonObject
            {
                ["access_token"] = st.MakeToken(access), ["id_token"] = st.MakeToken(id), ["token_type"] = "Bearer",
                ["not_before"] = now, ["expires_in"] = life, ["ext_expires_in"] = life, ["expires_on"] = now + life,
                ["id_token_expires_in"] = life, ["scope"] = scope, ["refresh_token"] = st.MakeToken(refresh),
                ["refresh_token_expires_in"] = 14 * 86400,
                ["client_info"] = State.B64($"{{\"uid\":\"{uid}\",\"utid\":\"{tid}\"}}")
            };
        }

        /// <summary>Sends the result to the redirect URI, in the query or as a posted form.</summary>
        static IResult Reply(Dictionary<string, string> q, Dictionary<string, string> result)
        {
            var redirect = q["redirect_uri"];
            if (q.GetValueOrDefault("response_mode") == "form_post")
            {
                var inputs = string.Concat(result.Select(p => $"<input type=\"hidden\" name=\"{p.Key}\" value=\"{WebUtility.HtmlEncode(p.Value)}\"/>"));
                return Results.Content($"<html><body onload=\"document.forms[0].submit()\"><form method=\"post\" action=\"{WebUtility.HtmlEncode(redirect)}\">{inputs}</form></body></html>", "text/html");
            }
            // Every response_mode other than form_post, fragment included, puts the result in the
            // query string here. The real services put it in the URL fragment when fragment is
            // asked for.
            var query = string.Join("&", result.Select(p => p.Key + "=" + Uri.EscapeDataString(p.Value)));
            return Results.Redirect(redirect + (redirect.Contains('?') ? "&" : "?") + query);
        }

        /// <summary>The sign-in page of a policy, carrying the request's parameters in hidden fields.</summary>
        static IResult Page(Dictionary<string, string> q, string policy, string error)
        {
            string E(string s) => WebUtility.HtmlEncode(s ?? "");
            var keep = string.Concat(q.Where(p => p.Key is not ("username" or "password" or "action" or "DisplayName" or "FirstName" or "Surname"))
                                      .Select(p => $"<input type=\"hidden\" name=\"{E(p.Key)}\" value=\"{E(p.Value)}\"/>"));
            string Field(string name, string label, string type = "text") =>
                $"<p><label for=\"{name}\">{label}</label><br/><input id=\"{name}\" name=\"{name}\" type=\"{type}\" value=\"{(type == "password" ? "" : E(q.GetValueOrDefault(name)))}\"/></p>";
            string title, fields;
            if (Is(policy, "reset"))
            {
                title = "Reset your password";
                fields = Field("username", "User name or e-mail") + Field("password", "New password", "password");
            }
            else
            {
                title = Is(policy, "edit") ? "Edit your profile" : policy == null ? "Sign in to Microsoft 365" : "Sign in";
                fields = Field("username", "User name or e-mail") + Field("password", "Password", "password");
                if (Is(policy, "edit"))
                    fields += Field("DisplayName", "Display name") + Field("FirstName", "First name") + Field("Surname", "Surname");
            }
            var forgot = title == "Sign in" ? "<button type=\"submit\" name=\"action\" value=\"forgot\">Forgot your password?</button>" : "";
            var html = $"<html><head><title>{title}</title></head><body><h2>{title}</h2>" +
                       (error.Length > 0 ? $"<p id=\"error\" style=\"color:red\">{E(error)}</p>" : "") +
                       $"<form method=\"post\">{keep}{fields}<button type=\"submit\" name=\"action\" value=\"signin\">Continue</button> " +
                       $"<button type=\"submit\" name=\"action\" value=\"cancel\">Cancel</button> {forgot}</form></body></html>";
            return Results.Content(html, "text/html");
        }
    }
}
