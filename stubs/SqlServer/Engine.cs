// Stand-in for Microsoft SQL Server / Azure SQL: runs T-SQL batches, procedures, functions and views
// on SQLite. Statements are parsed with ScriptDom; queries are translated to SQLite SQL, control
// flow (IF, DECLARE, SET, EXEC, RETURN, transactions) is interpreted here.
using System.Globalization;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using SQLitePCL;

namespace SqlServerStandIn;

public class Var { public ColType T = ColType.Unknown; public object? V; }

public class Frame
{
    public Session S = null!;
    public Dictionary<string, Var> Vars = new(StringComparer.OrdinalIgnoreCase);
    public bool NoCount, InProc, Returned;
    public long ReturnValue;
    public long RowCount;
    public object? Identity;
    public TdsWriter W = null!;
}

public class Rows
{
    public List<string> Names = new(); public List<ColType> Types = new(); public List<object?[]> Data = new();
}

public partial class Engine
{
    public readonly SqliteConnection Conn;
    readonly sqlite3 db;
    long tranIds;
    readonly Dictionary<string, TSqlFragment> parsed = new();
    public static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    public Engine(string path)
    {
        bool fresh = !File.Exists(path);
        Conn = new SqliteConnection("Data Source=" + path);
        Conn.Open();
        db = Conn.Handle!;
        Functions();
        Run("CREATE TABLE IF NOT EXISTS __obj(id INTEGER PRIMARY KEY, sch TEXT COLLATE NOCASE, name TEXT COLLATE NOCASE, xtype TEXT, def TEXT, sqlname TEXT, crdate TEXT)");
        // In this view, category is always 0 and uid is always 1 for every object, whatever its
        // schema, whereas SQL Server's sysobjects gives each object its own owner's schema id
        // there.
        Run("CREATE VIEW IF NOT EXISTS sysobjects AS SELECT id, name, xtype, xtype AS type, 0 AS category, 1 AS uid, crdate FROM __obj WHERE xtype <> 'SCH'");
        // This view has only id, name and colid, while SQL Server's syscolumns also carries type,
        // length, nullability and many other columns.
        Run("CREATE VIEW IF NOT EXISTS syscolumns AS SELECT o.id AS id, p.name AS name, p.cid + 1 AS colid FROM __obj o, pragma_table_info(o.sqlname) p WHERE o.xtype IN ('U','V')");
        if (!fresh) return;
        var dir = AppContext.BaseDirectory;
        var files = Directory.Exists(Path.Combine(dir, "sql")) ? Directory.GetFiles(Path.Combine(dir, "sql"), "*.sql").OrderBy(f => f, StringComparer.Ordinal).ToList() : new();
        files.Add(Path.Combine(dir, "demo.sql"));
        var s = new Session(null!, this);
        foreach (var f in files)
            foreach (var b in System.Text.RegularExpressions.Regex.Split(File.ReadAllText(f), @"^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.Multiline | System.Text.RegularExpressions.RegexOptions.IgnoreCase))
            {
                if (string.IsNullOrWhiteSpace(b)) continue;
                var w = new TdsWriter();
                Batch(s, b, w);
                if (LastError != null) Console.Error.WriteLine($"{Path.GetFileName(f)}: {LastError}\n{b[..Math.Min(200, b.Length)]}");
            }
    }

    public string? LastError;

    // ---------- raw SQLite access ----------
    public void Run(string sql) => Query(sql, null, null);

    // Runs one SQLite statement; returns rows when the statement yields columns.
    public Rows? Query(string sql, Dictionary<string, object?>? prms, List<ColType>? hints)
    {
        int rc = raw.sqlite3_prepare_v2(db, sql, out sqlite3_stmt st, out string _);
        if (rc != 0) throw Fail(raw.sqlite3_errmsg(db).utf8_to_string());
        try
        {
            if (prms != null)
                foreach (var (k, v) in prms)
                {
                    int i = raw.sqlite3_bind_parameter_index(st, k);
                    if (i <= 0) continue;
                    switch (v)
                    {
                        case null: raw.sqlite3_bind_null(st, i); break;
                        case long l: raw.sqlite3_bind_int64(st, i, l); break;
                        case double d: raw.sqlite3_bind_double(st, i, d); break;
                        case byte[] b: raw.sqlite3_bind_blob(st, i, b); break;
                        default: raw.sqlite3_bind_text(st, i, Convert.ToString(v, Inv)); break;
                    }
                }
            int n = raw.sqlite3_column_count(st);
            Rows? rows = n > 0 ? new Rows() : null;
            var decl = new List<string?>();
            var origin = new List<(string? t, string? c)>();
            for (int i = 0; i < n; i++)
            {
                rows!.Names.Add(raw.sqlite3_column_name(st, i).utf8_to_string()); decl.Add(raw.sqlite3_column_decltype(st, i).utf8_to_string());
                origin.Add((raw.sqlite3_column_table_name(st, i).utf8_to_string(), raw.sqlite3_column_origin_name(st, i).utf8_to_string()));
            }
            while (true)
            {
                rc = raw.sqlite3_step(st);
                if (rc == raw.SQLITE_DONE) break;
                if (rc != raw.SQLITE_ROW) throw Fail(raw.sqlite3_errmsg(db).utf8_to_string());
                if (rows == null) continue;
                var r = new object?[n];
                for (int i = 0; i < n; i++)
                    r[i] = raw.sqlite3_column_type(st, i) switch
                    {
                        raw.SQLITE_INTEGER => raw.sqlite3_column_int64(st, i),
                        raw.SQLITE_FLOAT => raw.sqlite3_column_double(st, i),
                        raw.SQLITE_TEXT => raw.sqlite3_column_text(st, i).utf8_to_string(),
                        raw.SQLITE_BLOB => raw.sqlite3_column_blob(st, i).ToArray(),
                        _ => null
                    };
                rows.Data.Add(r);
            }
            if (rows != null)
                for (int i = 0; i < n; i++)
                {
                    ColType t = hints != null && i < hints.Count ? hints[i] : ColType.Unknown;
                    if (t.IsUnknown && decl[i] == "INTEGER" && origin[i].t != null && ColTypes(origin[i].t!).TryGetValue(origin[i].c!, out var ot)) t = ot;
                    if (t.IsUnknown) t = decl[i] == "INTEGER" ? new(K.BigInt) : ColType.Parse(decl[i]);
                    if (t.IsUnknown) t = Infer(rows.Data.Select(r => r[i]));
                    rows.Types.Add(t);
                }
            return rows;
        }
        finally { raw.sqlite3_finalize(st); }
    }

    public long Changes => raw.sqlite3_changes(db);
    public long LastRowId => raw.sqlite3_last_insert_rowid(db);

    static readonly System.Text.RegularExpressions.Regex DateRx = new(@"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$");
    static readonly System.Text.RegularExpressions.Regex TimeRx = new(@"^\d\d:\d\d:\d\d\.\d{3}$");
    static ColType Infer(IEnumerable<object?> vals)
    {
        bool any = false, dbl = false, big = false, str = false, date = true, time = true, bin = false;
        foreach (var v in vals)
        {
            if (v == null) continue; any = true;
            if (v is long l) { if (l > int.MaxValue || l < int.MinValue) big = true; date = false; }
            else if (v is double) { dbl = true; date = false; }
            else if (v is string s) { str = true; if (!DateRx.IsMatch(s)) date = false; if (!TimeRx.IsMatch(s)) time = false; }
            else { bin = true; date = false; }
        }
        if (!any) return new(K.Str);
        if (bin) return new(K.Bin);
        if (str) return date ? new(K.DateTime) : time ? new(K.Time) : new(K.Str);
        if (dbl) return new(K.Float);
        return big ? new(K.BigInt) : new(K.Int);
    }

    static SqlError Fail(string msg)
    {
        var m = System.Text.RegularExpressions.Regex.Match(msg, @"no such (table|view): (.*)");
        if (m.Success) return new SqlError(208, $"Invalid object name '{m.Groups[2].Value.Trim('[', ']')}'.");
        m = System.Text.RegularExpressions.Regex.Match(msg, @"no such column: (.*)");
        if (m.Success) return new SqlError(207, $"Invalid column name '{m.Groups[1].Value}'.");
        // Every SQLite uniqueness failure maps to 2627 here, whereas SQL Server raises 2601
        // instead when the duplicate breaks a unique index rather than a PRIMARY KEY or UNIQUE
        // constraint.
        if (msg.Contains("UNIQUE constraint")) return new SqlError(2627, "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key. " + msg, 14);
        if (msg.Contains("NOT NULL constraint")) return new SqlError(515, "Cannot insert the value NULL into column. " + msg);
        return new SqlError(50000, msg);
    }

    // ---------- storage values ----------
    // Values are kept in SQLite form: long, double, string, byte[] or null. Dates are text
    // "yyyy-MM-dd HH:mm:ss.fff", times "HH:mm:ss.fff", GUIDs upper-case text.
    public static string DateText(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);

    /// <summary>
    /// Dates and TimeSpans are cut to whole milliseconds here, whereas SQL Server's datetime rounds
    /// to 1/300-second steps and datetime2 and time hold 100 ns. A DateTimeOffset also loses its
    /// offset here, unlike SQL Server's datetimeoffset, which keeps it.
    /// </summary>
    public static object? ToStorage(object? v) => v switch
    {
        null or DBNull => null,
        bool b => b ? 1L : 0L,
        int or long or short or byte or sbyte or uint or ushort => Convert.ToInt64(v),
        decimal or double or float => Convert.ToDouble(v),
        DateTime d => DateText(d),
        DateTimeOffset o => DateText(o.DateTime),
        TimeSpan t => new DateTime(1900, 1, 1).Add(t).ToString("HH:mm:ss.fff", Inv),
        Guid g => g.ToString().ToUpperInvariant(),
        byte[] b => b,
        Enum e => Convert.ToInt64(e),
        _ => Convert.ToString(v, Inv)
    };

    public static DateTime? ParseDate(object? v)
    {
        if (v == null) return null;
        if (v is long l) return new DateTime(1900, 1, 1).AddDays(l);
        if (v is double d) return new DateTime(1900, 1, 1).AddDays(d);
        string s = Convert.ToString(v, Inv)!.Trim();
        if (s == "") return new DateTime(1900, 1, 1);
        string[] fmts = { "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd", "yyyy.MM.dd", "yyyy.MM.dd HH:mm:ss", "HH:mm:ss.FFFFFFF", "HH:mm:ss", "HH:mm", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm", "yyyyMMdd HH:mm:ss" };
        if (DateTime.TryParseExact(s, fmts, Inv, DateTimeStyles.None, out var r))
            return s.Length <= 16 && s.Contains(':') && !s.Contains('-') ? new DateTime(1900, 1, 1).Add(r.TimeOfDay) : r;
        // A string no exact format matches is read day-first, so '03/04/2020' gives 3 April; SQL
        // Server under its default us_english language reads it month-first as 4 March.
        if (DateTime.TryParse(s, CultureInfo.GetCultureInfo("en-GB"), DateTimeStyles.None, out r)) return r;
        throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
    }

    // Converts a storage value to the storage form of a declared type.
    public static object? Coerce(object? v, ColType t)
    {
        if (v == null || t.IsUnknown) return v;
        try
        {
            switch (t.Kind)
            {
                case K.Int: case K.BigInt: case K.SmallInt: case K.TinyInt:
                    // No range check is made for int, smallint or tinyint here, so 3000000000
                    // stays a long rather than raising SQL Server's arithmetic overflow error; it
                    // only fails later, in ToClr's Convert.ToInt32.
                    return v switch { long => v, double d => (long)Math.Truncate(d), string s => long.Parse(s.Trim(), NumberStyles.Integer, Inv), _ => v };
                case K.Bit:
                    // A string that is neither 'true' nor a number gives 0 here, where SQL Server
                    // fails the conversion to bit.
                    return v switch { long l => l != 0 ? 1L : 0L, double d => d != 0 ? 1L : 0L, string s => s.Trim().Equals("true", StringComparison.OrdinalIgnoreCase) || (long.TryParse(s, out var x) && x != 0) ? 1L : 0L, _ => v };
                case K.Float: case K.Money: case K.Decimal:
                    {
                        // Money and decimal values are held as double, so digits beyond about 15
                        // significant ones are lost, unlike SQL Server's exact decimal of up to 38
                        // digits.
                        double d = v switch { long l => l, double x => x, string s => double.Parse(s.Trim(), NumberStyles.Float, Inv), _ => 0 };
                        if (t.Kind == K.Money) d = Math.Round(d, 4);
                        if (t.Kind == K.Decimal) d = Math.Round(d, t.Scale);
                        return d;
                    }
                case K.DateTime: return DateText(ParseDate(v)!.Value);
                case K.Date: return DateText(ParseDate(v)!.Value.Date);
                case K.Time: return ParseDate(v)!.Value.ToString("HH:mm:ss.fff", Inv);
                case K.Guid: return Convert.ToString(v, Inv)!.ToUpperInvariant();
                case K.Bin: return v is string s2 ? System.Text.Encoding.UTF8.GetBytes(s2) : v;
                // Trailing zeros are trimmed, so a money or decimal 1.50 becomes '1.5' here, while
                // SQL Server keeps the scale and gives '1.50'.
                default: return v is double dd ? dd.ToString("0.0###############", Inv).TrimEnd('0').TrimEnd('.') : Convert.ToString(v, Inv);
            }
        }
        catch (FormatException) { throw new SqlError(245, $"Conversion failed when converting the value '{v}' to data type {t.Kind}."); }
    }

    // Storage value to the CLR value sent on the wire for the column type.
    public static object? ToClr(object? v, ColType t)
    {
        if (v == null) return null;
        v = Coerce(v, t);
        return t.Kind switch
        {
            K.Int => (object)Convert.ToInt32(v), K.BigInt => Convert.ToInt64(v), K.SmallInt => Convert.ToInt16(v), K.TinyInt => Convert.ToByte(v),
            K.Bit => Convert.ToInt64(v) != 0, K.Float => Convert.ToDouble(v),
            K.Money or K.Decimal => Convert.ToDecimal(v),
            K.DateTime or K.Date => ParseDate(v), K.Time => ParseDate(v)!.Value.TimeOfDay,
            K.Guid => Guid.TryParse((string)v!, out var g) ? g : null,
            _ => v
        };
    }

    // ---------- catalog ----------
    public record Obj(long Id, string Sch, string Name, string XType, string Def, string SqlName);

    public static (string sch, string name) Split(string full)
    {
        var parts = full.Split('.').Select(p => p.Trim().Trim('[', ']', '"')).ToArray();
        return parts.Length >= 2 ? (parts[^2] == "" ? "dbo" : parts[^2], parts[^1]) : ("dbo", parts[0]);
    }
    public static (string, string) Split(SchemaObjectName n) => (n.SchemaIdentifier?.Value ?? "dbo", n.BaseIdentifier.Value);
    public static string SqlName(string sch, string name) => sch.Equals("dbo", StringComparison.OrdinalIgnoreCase) ? name : sch + "." + name;

    public Obj? Find(string sch, string name, string? xtype = null)
    {
        var r = Query("SELECT id, sch, name, xtype, def, sqlname FROM __obj WHERE sch = @s AND name = @n" + (xtype != null ? " AND xtype = @x" : ""),
            new() { ["@s"] = sch, ["@n"] = name, ["@x"] = xtype?.ToUpperInvariant() }, null)!;
        if (r.Data.Count == 0) return null;
        var d = r.Data[0];
        return new Obj((long)d[0]!, (string)d[1]!, (string)d[2]!, (string)d[3]!, (string?)d[4] ?? "", (string?)d[5] ?? "");
    }

    void AddObj(string sch, string name, string xtype, string def)
    {
        Query("INSERT INTO __obj(sch, name, xtype, def, sqlname, crdate) VALUES (@s, @n, @x, @d, @q, @c)",
            new() { ["@s"] = sch, ["@n"] = name, ["@x"] = xtype, ["@d"] = def, ["@q"] = SqlName(sch, name), ["@c"] = DateText(DateTime.Now) }, null);
    }
    void DelObj(long id) => Query("DELETE FROM __obj WHERE id = @i", new() { ["@i"] = id }, null);

    // Resolves a table/view name (synonyms followed) to its SQLite name.
    public string TableSql(SchemaObjectName n)
    {
        var (sch, name) = Split(n);
        if (n.SchemaIdentifier == null && (name.Equals("sysobjects", StringComparison.OrdinalIgnoreCase) || name.Equals("syscolumns", StringComparison.OrdinalIgnoreCase))) return name;
        var o = Find(sch, name);
        if (o != null && o.XType == "SN") { var (s2, n2) = Split(o.Def); return SqlName(s2, n2); }
        return SqlName(sch, name);
    }

    // ---------- transactions ----------
    public void BeginTran(Session s, TdsWriter w)
    {
        if (s.TranCount == 0)
        {
            Run("BEGIN");
            s.TranId = ++tranIds;
            w.EnvChangeBytes(8, BitConverter.GetBytes(s.TranId), Array.Empty<byte>());
        }
        s.TranCount++;
    }
    public void CommitTran(Session s, TdsWriter w)
    {
        if (s.TranCount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (--s.TranCount == 0)
        {
            Run("COMMIT");
            w.EnvChangeBytes(9, Array.Empty<byte>(), BitConverter.GetBytes(s.TranId));
        }
    }
    public void RollbackTran(Session s, TdsWriter w)
    {
        if (s.TranCount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        s.TranCount = 0;
        Run("ROLLBACK");
        w.EnvChangeBytes(10, Array.Empty<byte>(), BitConverter.GetBytes(s.TranId));
    }
    public void ResetSession(Session s)
    {
        if (s.TranCount > 0) { s.TranCount = 0; try { Run("ROLLBACK"); } catch (SqlError) { } }
        if (tranOwner == s) { tranOwner = null; Monitor.PulseAll(this); }
    }

    // One SQLite connection serves every session, so an open transaction holds the whole database:
    // the other sessions' requests wait for its end (as SQL Server's locks make them wait), at
    // most 30 seconds idle, or else they fail as a lock timeout.
    Session? tranOwner;
    public void Serve(Session s, TdsWriter w, Action request)
    {
        lock (this)
        {
            while (tranOwner != null && tranOwner != s)
                if (!Monitor.Wait(this, 30000)) { w.Message(true, 1222, 16, "Lock request time out period exceeded."); w.Done(0xFD, TdsWriter.Error, 0); return; }
            try { request(); }
            finally { tranOwner = s.TranCount > 0 ? s : null; Monitor.PulseAll(this); }
        }
    }

    // ---------- entry points ----------
    TSqlFragment Parse(string text)
    {
        if (parsed.TryGetValue(text, out var f)) return f;
        var p = new TSql170Parser(true);
        f = p.Parse(new StringReader(text), out var errs);
        if (errs.Count > 0) throw new SqlError(102, $"Incorrect syntax near line {errs[0].Line}: {errs[0].Message}", 15);
        if (parsed.Count > 500) parsed.Clear();
        parsed[text] = f;
        return f;
    }

    public void Batch(Session s, string text, TdsWriter w)
    {
        LastError = null;
        var fr = new Frame { S = s, W = w };
        try
        {
            var script = (TSqlScript)Parse(text);
            foreach (var b in script.Batches)
                foreach (var st in b.Statements) { Exec(fr, st, text); if (fr.Returned) break; }
        }
        catch (SqlError e) { Error(w, e, 0xFD); }
        catch (Exception e) when (e is not IOException) { Error(w, new SqlError(50000, e.Message), 0xFD); }
    }

    void Error(TdsWriter w, SqlError e, byte doneToken)
    {
        LastError = e.Message;
        w.Message(true, e.Number, e.Class, e.Message);
        w.Done(doneToken, TdsWriter.Error, 0);
    }

    public void Rpc(Session s, string name, List<RpcParam> ps, TdsWriter w)
    {
        LastError = null;
        var fr = new Frame { S = s, W = w, InProc = true };
        try
        {
            List<(RpcParam p, ColType t, Var v)> outs = new();
            if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                string stmt = Convert.ToString(ps[0].Value) ?? "";
                var decls = new Dictionary<string, (ColType, bool)>(StringComparer.OrdinalIgnoreCase);
                if (ps.Count > 1 && ps[1].Name.Equals("@params", StringComparison.OrdinalIgnoreCase) || ps.Count > 1 && ps[1].Name == "")
                    foreach (var d in SplitDecls(Convert.ToString(ps[1].Value) ?? ""))
                        decls[d.name] = (d.type, d.output);
                foreach (var p in ps.Skip(2))
                {
                    var t = decls.TryGetValue(p.Name, out var d) ? d.Item1 : p.Type;
                    var v = new Var { T = t, V = Coerce(ToStorage(p.Value), t) };
                    fr.Vars[p.Name] = v;
                    if (p.Output) outs.Add((p, t, v));
                }
                var script = (TSqlScript)Parse(stmt);
                foreach (var b in script.Batches)
                    foreach (var st in b.Statements) { Exec(fr, st, stmt); if (fr.Returned) break; }
            }
            else
            {
                var vals = ps.Select(p => (p.Name, (object?)ToStorage(p.Value), p.Output)).ToList();
                var res = CallProc(fr, name, vals);
                foreach (var (p, (t, v)) in ps.Zip(res)) if (p.Output) outs.Add((p, t, v));
            }
            w.ReturnStatus((int)fr.ReturnValue);
            int ord = 0;
            foreach (var (p, t, v) in outs)
            {
                var tt = t.IsUnknown ? p.Type : t;
                bool max = tt.Kind is K.Str or K.Bin;
                w.B(0xAC); w.U16(ord++); w.BVarChar(p.Name); w.B(1); w.I32(0); w.U16(0x09);
                w.TypeInfo(tt, max); w.Value(tt, max, ToClr(v.V, tt));
            }
            w.Done(0xFE, 0, 0);
        }
        catch (SqlError e) { Error(w, e, 0xFE); }
        catch (Exception e) when (e is not IOException) { Error(w, new SqlError(50000, e.Message), 0xFE); }
    }

    static IEnumerable<(string name, ColType type, bool output)> SplitDecls(string s)
    {
        int depth = 0, start = 0;
        var parts = new List<string>();
        for (int i = 0; i < s.Length; i++)
        {
            if (s[i] == '(') depth++; else if (s[i] == ')') depth--;
            else if (s[i] == ',' && depth == 0) { parts.Add(s[start..i]); start = i + 1; }
        }
        parts.Add(s[start..]);
        foreach (var p in parts.Select(x => x.Trim()).Where(x => x.Length > 0))
        {
            var toks = p.Split((char[]?)null, StringSplitOptions.RemoveEmptyEntries).ToList();
            bool output = toks.Count > 2 && (toks[^1].Equals("output", StringComparison.OrdinalIgnoreCase) || toks[^1].Equals("out", StringComparison.OrdinalIgnoreCase));
            string type = string.Join(" ", toks.Skip(1).Take(toks.Count - 1 - (output ? 1 : 0)));
            yield return (toks[0], ColType.Parse(type), output);
        }
    }

    // Runs a stored procedure; args are (name or "", storage value, output). Returns each arg's
    // declared type and variable (for output values), in the args' order.
    public List<(ColType, Var)> CallProc(Frame caller, string fullName, List<(string name, object? val, bool output)> args)
    {
        var (sch, name) = Split(fullName);
        var o = Find(sch, name, "P");
        if (o == null) throw new SqlError(2812, $"Could not find stored procedure '{fullName}'.");
        var body = (ProcedureStatementBody)((TSqlScript)Parse(o.Def)).Batches[0].Statements[0];
        var fr = new Frame { S = caller.S, W = caller.W, InProc = true };
        var result = new List<(ColType, Var)>();
        var given = new bool[body.Parameters.Count];
        for (int i = 0; i < args.Count; i++)
        {
            var a = args[i];
            int idx = a.name == "" ? i : body.Parameters.ToList().FindIndex(p => p.VariableName.Value.Equals(a.name, StringComparison.OrdinalIgnoreCase));
            if (idx < 0 || idx >= body.Parameters.Count)
                throw new SqlError(8145, $"{a.name} is not a parameter for procedure {name}.");
            var p = body.Parameters[idx];
            var t = ColType.Parse(TypeName(p.DataType));
            var v = new Var { T = t, V = Coerce(a.val, t) };
            fr.Vars[p.VariableName.Value] = v; given[idx] = true;
            result.Add((t, v));
        }
        for (int i = 0; i < body.Parameters.Count; i++)
        {
            if (given[i]) continue;
            var p = body.Parameters[i];
            if (p.Value == null) throw new SqlError(201, $"Procedure or function '{name}' expects parameter '{p.VariableName.Value}', which was not supplied.");
            var t = ColType.Parse(TypeName(p.DataType));
            fr.Vars[p.VariableName.Value] = new Var { T = t, V = Coerce(Eval(fr, p.Value, o.Def).v, t) };
        }
        foreach (var st in body.StatementList?.Statements ?? new List<TSqlStatement>())
        {
            Exec(fr, st, o.Def);
            if (fr.Returned) break;
        }
        caller.ReturnValue = fr.ReturnValue;
        caller.Identity = fr.Identity ?? caller.Identity;
        return result;
    }

    // Runs a scalar user function (called from SQLite through t_udf).
    public object? CallFunction(string fullName, object?[] args)
    {
        var (sch, name) = Split(fullName);
        var o = Find(sch, name, "FN") ?? throw new SqlError(4121, $"Cannot find either column \"{sch}\" or the user-defined function or aggregate \"{fullName}\", or the name is ambiguous.");
        var fn = (FunctionStatementBody)((TSqlScript)Parse(o.Def)).Batches[0].Statements[0];
        var fr = new Frame { S = null!, W = new TdsWriter(), InProc = true, NoCount = true };
        for (int i = 0; i < fn.Parameters.Count; i++)
        {
            var t = ColType.Parse(TypeName(fn.Parameters[i].DataType));
            // Missing arguments become null and extra ones are ignored here, whereas SQL Server
            // rejects a scalar function call that has the wrong number of arguments.
            fr.Vars[fn.Parameters[i].VariableName.Value] = new Var { T = t, V = Coerce(i < args.Length ? args[i] : null, t) };
        }
        var rt = fn.ReturnType is ScalarFunctionReturnType sr ? ColType.Parse(TypeName(sr.DataType)) : ColType.Unknown;
        fr.Vars["@@fnret"] = new Var { T = rt };
        if (fn.StatementList != null)
            foreach (var st in fn.StatementList.Statements) { Exec(fr, st, o.Def); if (fr.Returned) break; }
        return fr.Vars["@@fnret"].V;
    }

    public static string TypeName(DataTypeReference? d)
    {
        if (d == null) return "";
        string n = d.Name.BaseIdentifier.Value.ToLowerInvariant();
        if (d is ParameterizedDataTypeReference p && p.Parameters.Count > 0)
            n += "(" + string.Join(",", p.Parameters.Select(x => x.Value)) + ")";
        return n;
    }
}
