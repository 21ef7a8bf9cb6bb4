// Stand-in for Microsoft SQL Server / Azure SQL: the T-SQL built-in functions that SQLite lacks,
// registered as SQLite functions (t_*), and the bridge to user scalar functions.
using System.Globalization;

namespace SqlServerStandIn;

public partial class Engine
{
    static readonly DateTime Zero = new(1900, 1, 1);

    void F(string name, Func<object?[], object?> fn) => Conn.CreateFunction<object?>(name, a => fn(a.Select(x => x is DBNull ? null : x).ToArray()));

    public ColType FunctionType(string full)
    {
        var (sch, name) = Split(full);
        var o = Find(sch, name, "FN");
        if (o == null) return ColType.Unknown;
        var fn = (Microsoft.SqlServer.TransactSql.ScriptDom.FunctionStatementBody)((Microsoft.SqlServer.TransactSql.ScriptDom.TSqlScript)Parse(o.Def)).Batches[0].Statements[0];
        return fn.ReturnType is Microsoft.SqlServer.TransactSql.ScriptDom.ScalarFunctionReturnType sr ? ColType.Parse(TypeName(sr.DataType)) : ColType.Unknown;
    }

    static string? Str(object? v) => v == null ? null : v is double d ? d.ToString("0.############", Inv) : Convert.ToString(v, Inv);
    static double Num(object? v) => v is string s ? double.Parse(s.Trim(), NumberStyles.Float, Inv) : Convert.ToDouble(v, Inv);

    void Functions()
    {
        F("t_getdate", _ => DateText(DateTime.Now));
        F("t_newid", _ => Guid.NewGuid().ToString().ToUpperInvariant());
        F("t_len", a => Str(a[0])?.TrimEnd(' ').Length);
        // A negative length is clamped to zero here and gives an empty string, whereas SQL
        // Server's RIGHT raises an invalid length error.
        F("t_right", a => { var s = Str(a[0]); if (s == null || a[1] == null) return null; int n = (int)Math.Max(0, Num(a[1])); return n >= s.Length ? s : s[^n..]; });
        F("t_replace", a => a[0] == null || a[1] == null || a[2] == null ? null : Str(a[0])!.Replace(Str(a[1])!, Str(a[2])!, StringComparison.OrdinalIgnoreCase));
        F("t_floor", a => a[0] == null ? null : a[0] is long ? a[0] : Math.Floor(Num(a[0])));
        F("t_isnumeric", a => a[0] is long or double || double.TryParse(Str(a[0]), NumberStyles.Any, Inv, out _) ? 1L : 0L);
        F("t_concat", a => string.Concat(a.Select(Str)));
        // When the number is wider than the given length, this stub returns it whole with no
        // padding, whereas SQL Server's STR returns asterisks when the number does not fit.
        F("t_str", a => a[0] == null ? null : Math.Round(Num(a[0]), a.Length > 2 ? (int)Num(a[2]) : 0).ToString("0." + new string('#', a.Length > 2 ? (int)Num(a[2]) : 0), Inv).PadLeft(a.Length > 1 ? (int)Num(a[1]) : 10));
        F("t_space", a => a[0] == null ? null : new string(' ', (int)Num(a[0])));
        F("t_reverse", a => a[0] == null ? null : new string(Str(a[0])!.Reverse().ToArray()));
        F("t_format", a => a[0] == null ? null : ParseDateOrNull(a[0]) is DateTime d && a[0] is string ? d.ToString(Str(a[1]), CultureInfo.GetCultureInfo("en-GB")) : Num(a[0]).ToString(Str(a[1]), CultureInfo.GetCultureInfo("en-GB")));
        F("t_year", a => a[0] == null ? null : (long)ParseDate(a[0])!.Value.Year);
        F("t_month", a => a[0] == null ? null : (long)ParseDate(a[0])!.Value.Month);
        F("t_day", a => a[0] == null ? null : (long)ParseDate(a[0])!.Value.Day);
        F("t_dateadd", a => a[1] == null || a[2] == null ? null : DateText(DateAdd(Str(a[0])!, (long)Num(a[1]), ParseDate(a[2])!.Value)));
        F("t_datediff", a => a[1] == null || a[2] == null ? null : DateDiff(Str(a[0])!, ParseDate(a[1])!.Value, ParseDate(a[2])!.Value));
        F("t_dtadd", a => a[0] == null || a[1] == null ? null : DateText(ParseDate(a[0])!.Value + (ParseDate(a[1])!.Value - Zero)));
        F("t_dtsub", a => a[0] == null || a[1] == null ? null : DateText(ParseDate(a[0])!.Value - (ParseDate(a[1])!.Value - Zero)));
        F("t_add", a =>
        {
            object? x = a[0], y = a[1];
            if (x == null || y == null) return null;
            if (x is long l1 && y is long l2) return l1 + l2;
            if (x is not string && y is not string) return Num(x) + Num(y);
            if (x is string sx && y is string sy) return DateRx.IsMatch(sx) && DateRx.IsMatch(sy) ? DateText(ParseDate(sx)!.Value + (ParseDate(sy)!.Value - Zero)) : sx + sy;
            string s = x as string ?? (string)y!; object n = x is string ? y : x;
            if (DateRx.IsMatch(s)) return DateText(ParseDate(s)!.Value.AddDays(Num(n)));
            if (double.TryParse(s, NumberStyles.Float, Inv, out var dv)) return n is long ln && long.TryParse(s, out var ls) ? ls + ln : dv + Num(n);
            throw new SqlError(245, $"Conversion failed when converting the varchar value '{s}' to data type int.");
        });
        F("t_convert", a => TConvert(Str(a[0])!, a[1], a[2] == null ? null : (int)Num(a[2]), Str(a[3]) ?? ""));
        F("t_objid", a =>
        {
            if (a[0] == null) return null;
            var (sch, name) = Split(Str(a[0])!);
            var o = Find(sch, name);
            string? want = a.Length > 1 ? Str(a[1])?.Trim().ToUpperInvariant() : null;
            return o == null || o.XType == "SCH" || (want != null && o.XType != want) ? null : o.Id;
        });
        F("t_objdef", a => a[0] == null ? null : Query("SELECT def FROM __obj WHERE id = @i AND xtype IN ('P','FN','V')", new() { ["@i"] = a[0] }, null)!.Data.FirstOrDefault()?[0]);
        F("t_udf", a => CallFunction(Str(a[0])!, a.Skip(1).ToArray()));
    }

    static DateTime? ParseDateOrNull(object? v) { try { return ParseDate(v); } catch (SqlError) { return null; } }

    static string Part(string p) => p.ToLowerInvariant() switch
    {
        "yy" or "yyyy" or "year" => "year", "qq" or "q" or "quarter" => "quarter", "mm" or "m" or "month" => "month",
        "dy" or "y" or "dayofyear" => "dayofyear", "dd" or "d" or "day" => "day", "wk" or "ww" or "week" => "week",
        "dw" or "w" or "weekday" => "weekday", "hh" or "hour" => "hour", "mi" or "n" or "minute" => "minute",
        "ss" or "s" or "second" => "second", "ms" or "millisecond" => "millisecond", var x => x
    };

    /// <summary>
    /// An unrecognised date part falls through to adding days here, whereas SQL Server rejects it
    /// as not a recognized DATEADD option.
    /// </summary>
    static DateTime DateAdd(string part, long n, DateTime d) => Part(part) switch
    {
        "year" => d.AddYears((int)n), "quarter" => d.AddMonths(3 * (int)n), "month" => d.AddMonths((int)n),
        "week" => d.AddDays(7 * n), "hour" => d.AddHours(n), "minute" => d.AddMinutes(n), "second" => d.AddSeconds(n),
        "millisecond" => d.AddMilliseconds(n), _ => d.AddDays(n)
    };

    static long DateDiff(string part, DateTime a, DateTime b) => Part(part) switch
    {
        "year" => b.Year - a.Year,
        "quarter" => (b.Year - a.Year) * 4 + (b.Month - 1) / 3 - (a.Month - 1) / 3,
        "month" => (b.Year - a.Year) * 12 + b.Month - a.Month,
        "week" => ((b.Date.AddDays(-(int)b.DayOfWeek)) - a.Date.AddDays(-(int)a.DayOfWeek)).Days / 7,
        "hour" => (long)(new DateTime(b.Year, b.Month, b.Day, b.Hour, 0, 0) - new DateTime(a.Year, a.Month, a.Day, a.Hour, 0, 0)).TotalHours,
        "minute" => (long)(b.AddSeconds(-b.Second).AddMilliseconds(-b.Millisecond) - a.AddSeconds(-a.Second).AddMilliseconds(-a.Millisecond)).TotalMinutes,
        "second" => (long)(b.AddMilliseconds(-b.Millisecond) - a.AddMilliseconds(-a.Millisecond)).TotalSeconds,
        "millisecond" => (long)(b - a).TotalMilliseconds,
        _ => (b.Date - a.Date).Days
    };

    static readonly Dictionary<int, string> Styles = new()
    {
        [1] = "MM/dd/yy", [3] = "dd/MM/yy", [8] = "HH:mm:ss", [23] = "yyyy-MM-dd", [101] = "MM/dd/yyyy", [102] = "yyyy.MM.dd", [103] = "dd/MM/yyyy",
        [104] = "dd.MM.yyyy", [105] = "dd-MM-yyyy", [106] = "dd MMM yyyy", [107] = "MMM dd, yyyy", [108] = "HH:mm:ss", [110] = "MM-dd-yyyy",
        [111] = "yyyy/MM/dd", [112] = "yyyyMMdd", [113] = "dd MMM yyyy HH:mm:ss:fff", [114] = "HH:mm:ss:fff", [120] = "yyyy-MM-dd HH:mm:ss",
        [121] = "yyyy-MM-dd HH:mm:ss.fff", [126] = "yyyy-MM-ddTHH:mm:ss.fff", [127] = "yyyy-MM-ddTHH:mm:ss.fff",
    };

    // CONVERT/CAST: type is the T-SQL target type (or a kind name), src the source kind when known.
    static object? TConvert(string type, object? v, int? style, string src)
    {
        if (v == null) return null;
        var t = ColType.Parse(type);
        if (t.IsUnknown && Enum.TryParse<K>(type, out var k)) t = new(k);
        // A target type name that this stub cannot map returns the value unchanged, whereas SQL
        // Server raises an error for a type that is not defined.
        if (t.IsUnknown) return v;
        if (t.Kind == K.Str)
        {
            string? s;
            bool isDate = src is "DateTime" or "Date" or "Time" || (src == "" && v is string vs && DateRx.IsMatch(vs));
            // A style number missing from Styles falls through to the Date or default format here,
            // whereas SQL Server applies its own format for each style it supports, such as 2 or
            // 100.
            if (isDate)
            {
                var d = ParseDate(v)!.Value;
                if (src == "Time") s = d.ToString(style is 8 or 108 ? "HH:mm:ss" : "HH:mm:ss.fffffff", Inv);
                else if (style != null && Styles.TryGetValue(style.Value, out var f)) s = d.ToString(f, Inv);
                else if (src == "Date") s = d.ToString("yyyy-MM-dd", Inv);
                else s = d.ToString("MMM", Inv) + " " + d.Day.ToString(Inv).PadLeft(2) + " " + d.ToString("yyyy h:mmtt", Inv);
            }
            else if (src == "Money" && v is double or long) s = Num(v).ToString("0.00", Inv);
            else s = (string?)Coerce(v, t);
            int p = type.IndexOf('(');
            if (p > 0 && int.TryParse(type[(p + 1)..].TrimEnd(')'), out int len) && s!.Length > len) s = s[..len];
            return s;
        }
        if (t.IsDate && v is string ds && style != null)
        {
            var culture = style is 101 or 1 or 110 ? "en-US" : "en-GB";
            if (Styles.TryGetValue(style.Value, out var f) && DateTime.TryParseExact(ds.Trim(), f, Inv, DateTimeStyles.None, out var pd)) return Coerce(DateText(pd), t);
            if (DateTime.TryParse(ds, CultureInfo.GetCultureInfo(culture), DateTimeStyles.None, out pd)) return Coerce(DateText(pd), t);
        }
        return Coerce(v, t);
    }
}
