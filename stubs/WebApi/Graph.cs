// Part of the web stand-in (see Program.cs): the Microsoft Graph calls OfficeManager makes, under
// /v1.0, for a token from the Entra ID sign-in (SignIn.cs): /me, /me/sendMail and
// /users/{id}/sendMail (each sent message kept as a file in the state's "mail" folder), and a
// shared file's bytes through /shares and /drives (the files of the state's "drive" folder,
// seeded from drive/ beside the program).
using System.Text;
using System.Text.Json.Nodes;
using Microsoft.AspNetCore.StaticFiles;

namespace WebApi
{
    static class Graph
    {
        public static void Map(WebApplication app, State st)
        {
            var mailDir = Path.Combine(st.Dir, "mail");
            var driveDir = Path.Combine(st.Dir, "drive");
            var g = app.MapGroup("/v1.0");
            g.AddEndpointFilter(async (ctx, next) =>
            {
                var h = ctx.HttpContext.Request.Headers.Authorization.ToString();
                var claims = h.StartsWith("Bearer ") ? st.ReadToken(h.Substring(7)) : null;
                var user = (string)claims?["token_use"] == "access" && (string)claims["aud"] == "https://graph.microsoft.com"
                    ? st.UserByRef((string)claims["sub"]) : null;
                if (user == null) return Error(401, "InvalidAuthenticationToken", "Access token is empty or not valid.");
                ctx.HttpContext.Items["user"] = user;
                return await next(ctx);
            });

            g.MapGet("/me", (HttpContext ctx) =>
            {
                var u = ctx.User();
                return Http.Json(new JsonObject
                {
                    ["@odata.context"] = "https://graph.microsoft.com/v1.0/$metadata#users/$entity",
                    ["id"] = (string)u["UserRef"], ["displayName"] = (string)u["DisplayName"],
                    ["givenName"] = (string)u["FirstName"], ["surname"] = (string)u["Surname"],
                    ["mail"] = (string)u["Email"], ["userPrincipalName"] = (string)u["Email"]
                });
            });

            g.MapPost("/me/sendMail", (HttpRequest r) => Send(r.HttpContext, mailDir, (string)r.HttpContext.User()["Email"]));
            // Any signed-in user can send as any id here, and that id is recorded as the sender
            // without being looked up. Microsoft Graph, by contrast, resolves the user and
            // requires permission to send as them.
            g.MapPost("/users/{id}/sendMail", (HttpRequest r, string id) => Send(r.HttpContext, mailDir, id));

            g.MapGet("/shares/{shareId}/driveItem", (string shareId) =>
            {
                var file = SharedFile(driveDir, shareId);
                if (file == null) return Error(404, "itemNotFound", "The sharing link does not name a shared file.");
                return Http.Json(new JsonObject
                {
                    ["id"] = Path.GetFileName(file), ["name"] = Path.GetFileName(file), ["size"] = new FileInfo(file).Length,
                    ["file"] = new JsonObject { ["mimeType"] = new FileExtensionContentTypeProvider().TryGetContentType(file, out var mime) ? mime : "application/octet-stream" },
                    ["parentReference"] = new JsonObject { ["driveId"] = "stand-in-drive" }
                });
            });

            g.MapGet("/drives/{driveId}/items/{itemId}/content", (string driveId, string itemId) =>
            {
                var file = Path.Combine(driveDir, Path.GetFileName(itemId));
                if (driveId != "stand-in-drive" || !File.Exists(file)) return Error(404, "itemNotFound", "The item does not exist.");
                // Microsoft Graph answers this call with a 302 redirect to a download URL. This
                // stub returns the bytes directly in the response.
                return Results.File(File.ReadAllBytes(file), "application/octet-stream");
            });
        }

        static IResult Error(int status, string code, string message) =>
            Results.Content(new JsonObject { ["error"] = new JsonObject { ["code"] = code, ["message"] = message } }.ToJsonString(),
                            "application/json", null, status);

        /// <summary>Keeps a sendMail request's message, as sent by "from"; 202 as Graph answers.</summary>
        static async Task<IResult> Send(HttpContext ctx, string mailDir, string from)
        {
            JsonNode body;
            try { body = await JsonNode.ParseAsync(ctx.Request.Body); }
            catch (System.Text.Json.JsonException) { body = null; }
            var msg = body?["message"] ?? body?["Message"];
            var to = msg?["toRecipients"]?.AsArray();
            if (to == null || to.Count == 0) return Error(400, "ErrorInvalidRecipients", "At least one recipient is not valid.");
            Directory.CreateDirectory(mailDir);
            var saved = msg.DeepClone().AsObject();
            saved["sentBy"] = from;
            saved["sentDateTime"] = DateTime.UtcNow;
            saved["saveToSentItems"] = (body["saveToSentItems"] ?? body["SaveToSentItems"])?.DeepClone();
            File.WriteAllText(Path.Combine(mailDir, $"{DateTime.UtcNow:yyyyMMddHHmmssfff}-{Guid.NewGuid():N}.json"), saved.ToJsonString());
            return Results.StatusCode(202);
        }

        /// <summary>The drive file a sharing id ("u!" and the base64url of its link) names by its last segment.</summary>
        static string SharedFile(string driveDir, string shareId)
        {
            try
            {
                // Only "u!" sharing ids are read, and only the link's last path segment picks the
                // file, whatever its host. Microsoft Graph also accepts other share tokens and
                // resolves the whole link.
                if (!shareId.StartsWith("u!")) return null;
                var b = shareId.Substring(2).Replace('-', '+').Replace('_', '/');
                var link = Encoding.UTF8.GetString(Convert.FromBase64String(b.PadRight(b.Length + (4 - b.Length % 4) % 4, '=')));
                var name = Path.GetFileName(Uri.UnescapeDataString(new Uri(link).AbsolutePath));
                var file = Path.Combine(driveDir, name);
                return name.Length > 0 && File.Exists(file) ? file : null;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
