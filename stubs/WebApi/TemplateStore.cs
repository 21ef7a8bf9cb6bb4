// Part of the web stand-in (see Program.cs): the cloud template storage that dalneRio's
// ProjectCloudStorageAPI calls (dalneRioDownload / dalneRioUpload). One folder per project
// container (the project name, lower case, spaces as "-") under the state's store folder.
using System.IO.Compression;
using System.Text.Json.Nodes;

namespace WebApi
{
    static class TemplateStore
    {
        public static void Map(WebApplication app, State st)
        {
            app.MapGet("/api/dalneRioDownload", (HttpContext ctx, string ProjectContainer, string ActionType, string Value) =>
            {
                var root = Container(st, ctx, ProjectContainer);
                if (root == null) return Results.StatusCode(403);
                switch ((ActionType ?? "").ToLowerInvariant())
                {
                    case "map":
                        return Http.Json(Map(root));
                    case "getfile":
                        var file = Inside(root, Value);
                        if (file == null || !File.Exists(file)) return Results.NotFound();
                        return Results.File(File.ReadAllBytes(file), "application/octet-stream", Path.GetFileName(file));
                    case "getfolder":
                        var dir = Inside(root, Value);
                        if (dir == null || !Directory.Exists(dir)) return Results.NotFound();
                        return Results.File(Zip(dir, Path.GetFileName(dir)), "application/zip", Path.GetFileName(dir) + ".zip");
                    case "zip":
                        return Results.File(Zip(root, ""), "application/zip", "all.zip");
                    default:
                        return Results.BadRequest();
                }
            });

            app.MapPost("/api/dalneRioUpload", async (HttpContext ctx, string ProjectContainer, string ActionType, string Value) =>
            {
                var root = Container(st, ctx, ProjectContainer);
                if (root == null) return Results.StatusCode(403);
                var body = new MemoryStream();
                await ctx.Request.Body.CopyToAsync(body);
                body.Position = 0;
                switch ((ActionType ?? "").ToLowerInvariant())
                {
                    case "onefile":
                        var file = Inside(root, Value);
                        if (file == null || file == root) return Results.BadRequest();
                        Directory.CreateDirectory(Path.GetDirectoryName(file));
                        await File.WriteAllBytesAsync(file, body.ToArray());
                        return Results.Text("Success");
                    case "onefolder":
                        var dir = Inside(root, Value);
                        if (dir == null || dir == root) return Results.BadRequest();
                        return Results.Text(Unzip(body, dir) ? "Success" : "Refused");
                    case "all":
                        return Results.Text(Unzip(body, root) ? "Success" : "Refused");
                    default:
                        return Results.BadRequest();
                }
            });
        }

        /// <summary>The container's folder when it belongs to one of the signed-in user's projects, else null.</summary>
        static string Container(State st, HttpContext ctx, string name)
        {
            var user = ctx.User();
            var mine = user["Profiles"].AsArray().Select(p => st.Project((string)p["ProjectId"]))
                                       .Where(p => p != null)
                                       .Any(p => ((string)p["ProjectName"]).ToLowerInvariant().Replace(" ", "-") == name);
            if (!mine) return null;
            var dir = Path.Combine(st.StoreRoot, name);
            Directory.CreateDirectory(dir);
            return Path.GetFullPath(dir);
        }

        /// <summary>A path inside the container ("\" or "/" separated), or null when it leaves it.</summary>
        static string Inside(string root, string rel)
        {
            var full = Path.GetFullPath(Path.Combine(root, (rel ?? "").Replace('\\', '/').TrimStart('/')));
            return full == root || full.StartsWith(root + Path.DirectorySeparatorChar) ? full : null;
        }

        static JsonArray Map(string root)
        {
            var ans = new JsonArray();
            foreach (var dir in new[] { root }.Concat(Directory.GetDirectories(root, "*", SearchOption.AllDirectories)))
            {
                var rel = Path.GetRelativePath(root, dir).Replace('\\', '/');
                if (rel == ".") rel = "";
                ans.Add(new JsonObject
                {
                    ["Name"] = rel,
                    ["Url"] = rel,
                    ["Items"] = new JsonArray(Directory.GetFiles(dir).OrderBy(f => f).Select(f => (JsonNode)new JsonObject
                    {
                        ["Name"] = rel.Length == 0 ? Path.GetFileName(f) : rel + "/" + Path.GetFileName(f),
                        ["SimpleName"] = Path.GetFileName(f),
                        ["URL"] = rel.Length == 0 ? Path.GetFileName(f) : rel + "/" + Path.GetFileName(f),
                        ["ContentType"] = Path.GetExtension(f).TrimStart('.').ToLowerInvariant(),
                        ["FolderName"] = rel,
                        ["Created"] = File.GetCreationTimeUtc(f)
                    }).ToArray())
                });
            }
            return ans;
        }

        /// <summary>A zip of the folder's files, their names under prefix.</summary>
        static byte[] Zip(string dir, string prefix)
        {
            var ms = new MemoryStream();
            using (var zip = new ZipArchive(ms, ZipArchiveMode.Create, true))
            {
                foreach (var f in Directory.GetFiles(dir, "*", SearchOption.AllDirectories))
                {
                    var name = Path.GetRelativePath(dir, f).Replace('\\', '/');
                    zip.CreateEntryFromFile(f, prefix.Length == 0 ? name : prefix + "/" + name);
                }
            }
            return ms.ToArray();
        }

        /// <summary>Unpacks an uploaded zip into dir; false when it is no zip or an entry leaves dir.</summary>
        static bool Unzip(Stream body, string dir)
        {
            try
            {
                using var zip = new ZipArchive(body);
                foreach (var e in zip.Entries)
                {
                    if (e.FullName.EndsWith("/") || e.FullName.EndsWith("\\")) continue;
                    var target = Inside(dir, e.FullName);
                    if (target == null) return false;
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    e.ExtractToFile(target, true);
                }
                return true;
            }
            catch (InvalidDataException)
            {
                return false;
            }
        }
    }
}
