// Part of the web stand-in (see Program.cs): the data file (users, projects, profiles,
// configurations) and the tokens it signs.
using System.Security.Cryptography;
using System.Text;
using System.Text.Json.Nodes;

namespace WebApi
{
    class State
    {
        readonly string dataPath;
        readonly object gate = new object();
        public JsonObject Data { get; }
        public string Dir { get; }
        public string StoreRoot { get; }
        public string SqlServer { get; }
        readonly byte[] key;

        public State(string stateDir, string seedDir, string sqlServer)
        {
            Directory.CreateDirectory(stateDir);
            dataPath = Path.Combine(stateDir, "data.json");
            if (!File.Exists(dataPath)) File.Copy(Path.Combine(seedDir, "data.json"), dataPath);
            Dir = stateDir;
            foreach (var seed in new[] { "store", "drive" })
                if (!Directory.Exists(Path.Combine(stateDir, seed))) CopyDir(Path.Combine(seedDir, seed), Path.Combine(stateDir, seed));
            StoreRoot = Path.Combine(stateDir, "store");
            Data = JsonNode.Parse(File.ReadAllText(dataPath)).AsObject();
            key = Convert.FromBase64String((string)Data["SigningKey"]);
            SqlServer = sqlServer;
        }

        static void CopyDir(string from, string to)
        {
            Directory.CreateDirectory(to);
            if (!Directory.Exists(from)) return;
            foreach (var f in Directory.GetFiles(from)) File.Copy(f, Path.Combine(to, Path.GetFileName(f)));
            foreach (var d in Directory.GetDirectories(from)) CopyDir(d, Path.Combine(to, Path.GetFileName(d)));
        }

        /// <summary>Runs a change to the data under the lock and writes the file.</summary>
        public T Change<T>(Func<T> change)
        {
            lock (gate)
            {
                var ans = change();
                File.WriteAllText(dataPath, Data.ToJsonString(new System.Text.Json.JsonSerializerOptions { WriteIndented = true }));
                return ans;
            }
        }

        public IEnumerable<JsonObject> Users => Data["Users"].AsArray().Select(u => u.AsObject());
        public IEnumerable<JsonObject> Projects => Data["Projects"].AsArray().Select(p => p.AsObject());
        public int Lifetime => (int?)Data["TokenLifetimeMinutes"] ?? 60;

        public JsonObject UserByRef(string uRef) => Users.FirstOrDefault(u => string.Equals((string)u["UserRef"], uRef, StringComparison.OrdinalIgnoreCase));
        public JsonObject UserByName(string name) => Users.FirstOrDefault(u => string.Equals((string)u["UserName"], name, StringComparison.OrdinalIgnoreCase)
                                                                          || string.Equals((string)u["Email"], name, StringComparison.OrdinalIgnoreCase));
        public JsonObject Project(string id) => Projects.FirstOrDefault(p => string.Equals((string)p["ProjectId"], id, StringComparison.OrdinalIgnoreCase));

        /// <summary>The user named by an "id" or "access" token from an Authorization header, or null.</summary>
        public JsonObject UserFromBearer(string header)
        {
            if (header == null || !header.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase)) return null;
            var claims = ReadToken(header.Substring(7).Trim());
            var use = (string)claims?["token_use"];
            if (use != "id" && use != "access") return null;
            return UserByRef((string)claims["sub"]);
        }

        static string B64(byte[] b) => Convert.ToBase64String(b).TrimEnd('=').Replace('+', '-').Replace('/', '_');
        public static string B64(string s) => B64(Encoding.UTF8.GetBytes(s));
        static byte[] UnB64(string s)
        {
            s = s.Replace('-', '+').Replace('_', '/');
            return Convert.FromBase64String(s.PadRight(s.Length + (4 - s.Length % 4) % 4, '='));
        }
        public static string Sha256(string s) => B64(SHA256.HashData(Encoding.ASCII.GetBytes(s)));

        /// <summary>An HS256 JWT over the claims, signed with the data file's key.</summary>
        public string MakeToken(JsonObject claims)
        {
            var head = B64("{\"alg\":\"HS256\",\"typ\":\"JWT\",\"kid\":\"stand-in\"}") + "." + B64(claims.ToJsonString());
            return head + "." + B64(HMACSHA256.HashData(key, Encoding.ASCII.GetBytes(head)));
        }

        /// <summary>The claims of a token this stand-in signed and that has not expired, else null.</summary>
        public JsonObject ReadToken(string token)
        {
            try
            {
                var parts = token.Split('.');
                if (parts.Length != 3) return null;
                var sig = HMACSHA256.HashData(key, Encoding.ASCII.GetBytes(parts[0] + "." + parts[1]));
                if (!CryptographicOperations.FixedTimeEquals(sig, UnB64(parts[2]))) return null;
                var claims = JsonNode.Parse(UnB64(parts[1])).AsObject();
                // A token without "exp" makes this cast throw, and the catch below turns that into
                // null, so such a token is refused; RFC 7519 makes the claim optional.
                if ((long)claims["exp"] < DateTimeOffset.UtcNow.ToUnixTimeSeconds()) return null;
                return claims;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
