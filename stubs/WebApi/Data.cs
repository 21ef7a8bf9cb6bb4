// Part of the web stand-in (see Program.cs): the web API's data calls. RunSQL and ProcRunner run
// the posted SQL or procedure on the project's database (the SQL Server stand-in) and answer its
// rows as a JSON table; DataRoot keeps JSON documents by path (GET answers one, 404 while there is
// none; POST stores one); the reporting calls (ctxReporting's BaseUrl) answer the report library
// of reports.json: its report definitions, and the tasks that create the procedures asked for.
using System.Data;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using Microsoft.Data.SqlClient;

namespace WebApi
{
    static class Data
    {
        public static void Map(WebApplication app, State st)
        {
            var api = app.MapGroup("/api");
            var docs = Path.Combine(st.Dir, "dataroot");

            api.MapPost("/Data/RunSQL", async (HttpContext ctx, string ProjectId) =>
            {
                var msg = await JsonNode.ParseAsync(ctx.Request.Body);
                var con = Connection(st, ctx, ProjectId);
                if (con == null) return Results.StatusCode(403);
                if (string.IsNullOrWhiteSpace((string)msg?["SQLText"])) return Results.BadRequest();
                return await Run(con, new SqlCommand((string)msg["SQLText"]));
            });

            api.MapPost("/Data/ProcRunner", async (HttpContext ctx, string ProjectId) =>
            {
                var rnr = await JsonNode.ParseAsync(ctx.Request.Body);
                var con = Connection(st, ctx, ProjectId);
                if (con == null) return Results.StatusCode(403);
                var proc = (string)rnr?["ProcName"] ?? "";
                if (!Regex.IsMatch(proc, @"^[\w\.\[\]]+$")) return Results.BadRequest();
                var cmd = new SqlCommand();
                var args = new List<string>();
                foreach (var p in rnr["ParamList"]?.AsArray() ?? new JsonArray())
                {
                    var name = "@" + ((string)p["ParamName"] ?? "").TrimStart('@');
                    if (!Regex.IsMatch(name, @"^@\w+$")) return Results.BadRequest();
                    var prm = cmd.Parameters.AddWithValue(name, Value(p["ParamValue"], (string)p["ParamType"]));
                    var output = (bool?)p["OutputParam"] ?? false;
                    if (output) prm.Direction = ParameterDirection.InputOutput;
                    args.Add($"{name} = {name}{(output ? " OUTPUT" : "")}");
                }
                cmd.CommandText = $"EXEC {proc} {string.Join(", ", args)}";
                return await Run(con, cmd);
            });

            api.MapGet("/DataRoot/{**path}", (string path) =>
            {
                var file = Doc(docs, path);
                return file != null && File.Exists(file) ? Results.Text(File.ReadAllText(file), "application/json") : Results.NotFound();
            });

            api.MapPost("/DataRoot/{**path}", async (HttpRequest r, string path) =>
            {
                var file = Doc(docs, path);
                if (file == null) return Results.BadRequest();
                JsonNode body;
                try { body = await JsonNode.ParseAsync(r.Body); }
                catch (JsonException) { return Results.BadRequest(); }
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                await File.WriteAllTextAsync(file, body?.ToJsonString() ?? "null");
                return Results.Text(body?.ToJsonString() ?? "null", "application/json");
            });

            api.MapGet("/ctxReportingGetAllReports", (HttpContext ctx, string ProjectId) =>
            {
                if (Connection(st, ctx, ProjectId) == null) return Results.StatusCode(403);
                return Http.Json(Library()["Reports"].DeepClone());
            });

            api.MapPost("/ctxReportingGetMissingProcs", async (HttpContext ctx, string ProjectId) =>
            {
                var names = await JsonNode.ParseAsync(ctx.Request.Body);
                if (Connection(st, ctx, ProjectId) == null) return Results.StatusCode(403);
                var procs = Library()["Procs"].AsObject();
                var tasks = (names?.AsArray() ?? new JsonArray()).Select(n => (string)n)
                    .Where(n => n != null && procs.ContainsKey(n))
                    .Select(n => (JsonNode)new JsonObject
                    {
                        ["ctxTaskType"] = "CreateProc", ["preTaskSQL"] = "", ["TaskSQL"] = (string)procs[n], ["postTaskSQL"] = ""
                    });
                return Http.Json(new JsonArray(tasks.ToArray()));
            });
        }

        static JsonNode Library() => JsonNode.Parse(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "reports.json")));

        /// <summary>The connection string of a project the signed-in user belongs to, else null.</summary>
        static string Connection(State st, HttpContext ctx, string projectId)
        {
            var prj = st.Project(projectId ?? "");
            var member = ctx.User()["Profiles"].AsArray().Any(p => string.Equals((string)p["ProjectId"], projectId, StringComparison.OrdinalIgnoreCase) && !((bool?)p["Pending"] ?? false));
            return prj != null && member ? ((string)prj["ProjectConnectionString"]).Replace("{SqlServer}", st.SqlServer) : null;
        }

        static object Value(JsonNode v, string type)
        {
            if (v == null) return DBNull.Value;
            var s = v.GetValueKind() == JsonValueKind.String ? (string)v : v.ToJsonString();
            switch ((type ?? "").ToLowerInvariant())
            {
                case "int": case "int32": case "integer": return int.Parse(s);
                case "long": case "int64": case "bigint": return long.Parse(s);
                case "decimal": case "money": return decimal.Parse(s, System.Globalization.CultureInfo.InvariantCulture);
                case "double": case "float": return double.Parse(s, System.Globalization.CultureInfo.InvariantCulture);
                case "bool": case "boolean": case "bit": return bool.Parse(s);
                case "date": case "datetime": return DateTime.Parse(s, System.Globalization.CultureInfo.InvariantCulture);
                default: return s;
            }
        }

        /// <summary>Runs the command; its first result's rows as a JSON table, or the SQL error's message with 400.</summary>
        static async Task<IResult> Run(string conStr, SqlCommand cmd)
        {
            try
            {
                await using var con = new SqlConnection(conStr);
                await con.OpenAsync();
                cmd.Connection = con;
                var rows = new JsonArray();
                await using (var rd = await cmd.ExecuteReaderAsync())
                {
                    while (await rd.ReadAsync())
                    {
                        var row = new JsonObject();
                        for (var i = 0; i < rd.FieldCount; i++)
                            row[rd.GetName(i)] = rd.IsDBNull(i) ? null : JsonValue.Create(rd.GetValue(i) is var o && o is byte[] b ? Convert.ToBase64String(b) : o);
                        rows.Add(row);
                    }
                }
                return Http.Json(rows);
            }
            catch (SqlException ex)
            {
                return Results.Text(ex.Message, "text/plain", null, 400);
            }
        }

        static string Doc(string root, string path)
        {
            var full = Path.GetFullPath(Path.Combine(root, (path ?? "").Replace('\\', '/').Trim('/') + ".json"));
            return full.StartsWith(Path.GetFullPath(root) + Path.DirectorySeparatorChar) ? full : null;
        }
    }
}
