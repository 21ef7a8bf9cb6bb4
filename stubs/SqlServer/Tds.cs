// Stand-in for Microsoft SQL Server / Azure SQL: the TDS 7.4 wire protocol (tokens, types,
// packets) as far as Microsoft.Data.SqlClient uses it against the project's database.
using System.Buffers.Binary;
using System.Text;

namespace SqlServerStandIn;

public enum K { Int, BigInt, SmallInt, TinyInt, Bit, Float, Money, Decimal, DateTime, Date, Time, Str, Guid, Bin }

public record ColType(K Kind, int Scale = 0)
{
    public static readonly ColType Unknown = new(K.Str, -1);
    public bool IsUnknown => Scale == -1 && Kind == K.Str;
    public bool IsNumeric => Kind <= K.Decimal;
    public bool IsDate => Kind is K.DateTime or K.Date or K.Time;

    // Maps a T-SQL type name ("varchar(50)", "money", "[int]") to its kind.
    public static ColType Parse(string? name)
    {
        if (string.IsNullOrWhiteSpace(name)) return Unknown;
        string n = name.Trim().Trim('[', ']').ToLowerInvariant();
        int p = n.IndexOf('(');
        string baseName = (p >= 0 ? n[..p] : n).Trim().Trim('[', ']').Split(' ')[0];
        int scale = 0;
        if (p >= 0)
        {
            var parts = n[(p + 1)..].TrimEnd(')').Split(',');
            if (parts.Length > 1) int.TryParse(parts[1], out scale);
        }
        // Names not listed here give Unknown rather than an error. Datetime, smalldatetime,
        // datetime2 and datetimeoffset all collapse into one kind, so values lose the distinctions
        // that SQL Server keeps between those types.
        return baseName switch
        {
            "int" or "integer" => new(K.Int),
            "bigint" => new(K.BigInt),
            "smallint" => new(K.SmallInt),
            "tinyint" => new(K.TinyInt),
            "bit" => new(K.Bit),
            "float" or "real" or "double" => new(K.Float),
            "money" or "smallmoney" => new(K.Money),
            "decimal" or "numeric" => new(K.Decimal, scale),
            "datetime" or "smalldatetime" or "datetime2" or "datetimeoffset" => new(K.DateTime),
            "date" => new(K.Date),
            "time" => new(K.Time),
            "uniqueidentifier" => new(K.Guid),
            "varbinary" or "binary" or "image" or "timestamp" or "rowversion" => new(K.Bin),
            "char" or "varchar" or "nchar" or "nvarchar" or "text" or "ntext" or "sysname" or "xml" => new(K.Str),
            _ => Unknown
        };
    }
}

public class TdsWriter
{
    public readonly MemoryStream Ms = new();
    int lastDone = -1;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

    public void B(byte b) => Ms.WriteByte(b);
    public void U16(int v) { Span<byte> s = stackalloc byte[2]; BinaryPrimitives.WriteUInt16LittleEndian(s, (ushort)v); Ms.Write(s); }
    public void I32(int v) { Span<byte> s = stackalloc byte[4]; BinaryPrimitives.WriteInt32LittleEndian(s, v); Ms.Write(s); }
    public void I64(long v) { Span<byte> s = stackalloc byte[8]; BinaryPrimitives.WriteInt64LittleEndian(s, v); Ms.Write(s); }
    public void Bytes(byte[] b) => Ms.Write(b);
    public void BVarChar(string s) { B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    // Writes a token whose body length is a 2-byte prefix.
    public void Sized(byte token, Action<TdsWriter> body)
    {
        var t = new TdsWriter(); body(t);
        B(token); U16((int)t.Ms.Length); Bytes(t.Ms.ToArray());
    }

    public void EnvChange(byte type, string nv, string ov) =>
        Sized(0xE3, w => { w.B(type); w.BVarChar(nv); w.BVarChar(ov); });

    public void EnvChangeBytes(byte type, byte[] nv, byte[] ov) =>
        Sized(0xE3, w => { w.B(type); w.B((byte)nv.Length); w.Bytes(nv); w.B((byte)ov.Length); w.Bytes(ov); });

    public void Message(bool error, int number, byte cls, string text, string proc = "", int line = 1) =>
        Sized(error ? (byte)0xAA : (byte)0xAB, w =>
        {
            // The state is always 1, the server name is fixed and the line defaults to 1, whereas
            // SQL Server reports the real state, server name and line of the error.
            w.I32(number); w.B(1); w.B(cls); w.UsVarChar(text); w.BVarChar("SQLSTANDIN"); w.BVarChar(proc); w.I32(line);
        });

    public const int More = 0x1, Error = 0x2, Count = 0x10, Attn = 0x20;
    public void Done(byte token, int status, long rows, int curCmd = 0xC1)
    {
        lastDone = (int)Ms.Length;
        B(token); U16(status); U16(curCmd); I64(rows);
    }
    // Clears the MORE bit of the last DONE written (the end of a response).
    public void EndResponse()
    {
        if (lastDone < 0) { Done(0xFD, 0, 0); return; }
        var buf = Ms.GetBuffer();
        buf[lastDone + 1] &= 0xFE;
    }

    public void ReturnStatus(int v) { B(0x79); I32(v); }

    // TYPE_INFO for a column kind; long strings/blobs go as (max) PLP.
    public void TypeInfo(ColType t, bool max)
    {
        switch (t.Kind)
        {
            case K.Int: B(0x26); B(4); break;
            case K.BigInt: B(0x26); B(8); break;
            case K.SmallInt: B(0x26); B(2); break;
            case K.TinyInt: B(0x26); B(1); break;
            case K.Bit: B(0x68); B(1); break;
            case K.Float: B(0x6D); B(8); break;
            case K.Money: B(0x6E); B(8); break;
            // Decimal columns always announce a 17-byte length and precision 38, whatever the
            // declared precision, whereas SQL Server sends the column's own precision.
            case K.Decimal: B(0x6A); B(17); B(38); B((byte)t.Scale); break;
            // Every date-time kind is sent as the legacy datetime type with 1/300-second ticks, so
            // datetime2 and datetimeoffset values lose precision and offset compared with SQL
            // Server.
            case K.DateTime: B(0x6F); B(8); break;
            case K.Date: B(0x28); break;
            case K.Time: B(0x29); B(7); break;
            case K.Guid: B(0x24); B(16); break;
            case K.Bin: B(0xA5); U16(max ? 0xFFFF : 8000); break;
            // Every string, including varchar and text columns, is sent as nvarchar in UTF-16 with
            // one fixed collation, whereas SQL Server uses the column's own type and collation.
            default: B(0xE7); U16(max ? 0xFFFF : 8000); Bytes(Collation); break;
        }
    }

    public void ColMetadata(IList<(string name, ColType type, bool max)> cols)
    {
        B(0x81); U16(cols.Count);
        foreach (var c in cols)
        {
            I32(0); U16(0x0009); // nullable, updatable unknown
            TypeInfo(c.type, c.max);
            BVarChar(c.name);
        }
    }

    // Writes one value in the column's wire form; v is already a CLR value of the right kind or null.
    public void Value(ColType t, bool max, object? v)
    {
        bool nul = v == null || v is DBNull;
        switch (t.Kind)
        {
            case K.Int: if (nul) B(0); else { B(4); I32(Convert.ToInt32(v)); } break;
            case K.BigInt: if (nul) B(0); else { B(8); I64(Convert.ToInt64(v)); } break;
            case K.SmallInt: if (nul) B(0); else { B(2); U16(Convert.ToInt16(v)); } break;
            case K.TinyInt: if (nul) B(0); else { B(1); B(Convert.ToByte(v)); } break;
            case K.Bit: if (nul) B(0); else { B(1); B(Convert.ToBoolean(v) ? (byte)1 : (byte)0); } break;
            case K.Float: if (nul) B(0); else { B(8); I64(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v))); } break;
            case K.Money:
                if (nul) B(0);
                else { long m = (long)Math.Round(Convert.ToDecimal(v) * 10000m); B(8); I32((int)(m >> 32)); I32((int)(m & 0xFFFFFFFF)); }
                break;
            case K.Decimal:
                if (nul) B(0);
                else
                {
                    decimal d = Math.Round(Convert.ToDecimal(v), Math.Min(t.Scale, 28));
                    var mag = new System.Numerics.BigInteger(decimal.Truncate(Math.Abs(d) * Pow10(t.Scale)));
                    B(17); B(d < 0 ? (byte)0 : (byte)1);
                    var mb = mag.ToByteArray(); var pad = new byte[16]; Array.Copy(mb, pad, Math.Min(16, mb.Length)); Bytes(pad);
                }
                break;
            case K.DateTime:
                if (nul) B(0);
                else
                {
                    var dt = (DateTime)v!;
                    int days = (int)(dt.Date - new DateTime(1900, 1, 1)).TotalDays;
                    uint ticks = (uint)Math.Round((dt - dt.Date).TotalMilliseconds * 0.3);
                    B(8); I32(days); I32((int)ticks);
                }
                break;
            case K.Date:
                if (nul) B(0);
                else { int days = (int)(((DateTime)v!).Date - DateTime.MinValue).TotalDays; B(3); B((byte)days); B((byte)(days >> 8)); B((byte)(days >> 16)); }
                break;
            case K.Time:
                if (nul) B(0);
                else { long ticks = ((TimeSpan)v!).Ticks; B(5); for (int i = 0; i < 5; i++) B((byte)(ticks >> (8 * i))); }
                break;
            case K.Guid: if (nul) B(0); else { B(16); Bytes(((Guid)v!).ToByteArray()); } break;
            case K.Bin: Var(nul ? null : (byte[])v!, max); break;
            default: Var(nul ? null : Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture)!), max); break;
        }
    }

    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }

    void Var(byte[]? data, bool max)
    {
        if (!max) { if (data == null) U16(0xFFFF); else { U16(data.Length); Bytes(data); } return; }
        if (data == null) { I64(-1); return; }
        I64(data.Length);
        if (data.Length > 0) { I32(data.Length); Bytes(data); }
        I32(0);
    }
}

// Reads the values of RPC parameters (TYPE_INFO followed by the value).
public class TdsReader
{
    readonly byte[] buf; public int Pos;
    public TdsReader(byte[] b, int pos = 0) { buf = b; Pos = pos; }
    public bool Eof => Pos >= buf.Length;
    public byte B() => buf[Pos++];
    public int U16() { int v = BinaryPrimitives.ReadUInt16LittleEndian(buf.AsSpan(Pos)); Pos += 2; return v; }
    public int I32() { int v = BinaryPrimitives.ReadInt32LittleEndian(buf.AsSpan(Pos)); Pos += 4; return v; }
    public long I64() { long v = BinaryPrimitives.ReadInt64LittleEndian(buf.AsSpan(Pos)); Pos += 8; return v; }
    public byte[] Take(int n) { var r = buf.AsSpan(Pos, n).ToArray(); Pos += n; return r; }
    public string Chars(int n) { var s = Encoding.Unicode.GetString(buf, Pos, n * 2); Pos += n * 2; return s; }
    public string BVarChar() => Chars(B());
    public string UsVarChar() => Chars(U16());

    // Returns (declared type, value as CLR object or null).
    public (ColType, object?) TypedValue()
    {
        byte t = B();
        switch (t)
        {
            case 0x26: { B(); int n = B(); return n switch { 0 => (new(K.Int), null), 1 => (new(K.TinyInt), (object)(int)B()), 2 => (new(K.SmallInt), (object)(short)U16()), 4 => (new(K.Int), I32()), _ => (new(K.BigInt), I64()) }; }
            case 0x38: return (new(K.Int), I32());
            case 0x7F: return (new(K.BigInt), I64());
            case 0x34: return (new(K.SmallInt), (short)U16());
            case 0x30: return (new(K.TinyInt), (int)B());
            case 0x32: return (new(K.Bit), B() != 0);
            case 0x1F: return (ColType.Unknown, null);
            case 0x68: { B(); int n = B(); return (new(K.Bit), n == 0 ? null : B() != 0); }
            case 0x6D: { B(); int n = B(); if (n == 0) return (new(K.Float), null); return (new(K.Float), n == 4 ? BitConverter.Int32BitsToSingle(I32()) : BitConverter.Int64BitsToDouble(I64())); }
            case 0x3E: return (new(K.Float), BitConverter.Int64BitsToDouble(I64()));
            case 0x6E: { B(); int n = B(); if (n == 0) return (new(K.Money), null); if (n == 4) return (new(K.Money), I32() / 10000m); long hi = (uint)I32(); long lo = (uint)I32(); return (new(K.Money), (decimal)((hi << 32) | lo) / 10000m); }
            case 0x6A: case 0x6C:
                {
                    B(); B(); int scale = B(); int n = B();
                    if (n == 0) return (new(K.Decimal, scale), null);
                    bool pos = B() == 1;
                    var mag = new System.Numerics.BigInteger(Take(n - 1), isUnsigned: true);
                    decimal d = (decimal)mag; for (int i = 0; i < scale; i++) d /= 10;
                    return (new(K.Decimal, scale), pos ? d : -d);
                }
            case 0x6F:
                {
                    B(); int n = B();
                    if (n == 0) return (new(K.DateTime), null);
                    if (n == 4) { int d = U16(), m = U16(); return (new(K.DateTime), new DateTime(1900, 1, 1).AddDays(d).AddMinutes(m)); }
                    int days = I32(); uint ticks = (uint)I32();
                    return (new(K.DateTime), new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks / 0.3)));
                }
            case 0x28: { int n = B(); if (n == 0) return (new(K.Date), null); return (new(K.Date), DateTime.MinValue.AddDays(Date3())); }
            case 0x29: { int sc = B(); int n = B(); if (n == 0) return (new(K.Time), null); return (new(K.Time), new TimeSpan(TimeTicks(n, sc))); }
            case 0x2A: case 0x2B:
                {
                    int sc = B(); int n = B();
                    if (n == 0) return (new(K.DateTime), null);
                    int tl = n - 3 - (t == 0x2B ? 2 : 0);
                    long ticks = TimeTicks(tl, sc); int days = Date3();
                    if (t == 0x2B) U16();
                    return (new(K.DateTime), DateTime.MinValue.AddDays(days).AddTicks(ticks));
                }
            case 0x24: { B(); int n = B(); return (new(K.Guid), n == 0 ? null : new Guid(Take(16))); }
            case 0xE7: case 0xA7: case 0xEF: case 0xAF:
                {
                    int max = U16(); Take(5);
                    byte[]? d = max == 0xFFFF ? Plp() : Short();
                    if (d == null) return (new(K.Str), null);
                    return (new(K.Str), t is 0xE7 or 0xEF ? Encoding.Unicode.GetString(d) : Encoding.Latin1.GetString(d));
                }
            case 0xA5: case 0xAD: { int max = U16(); return (new(K.Bin), max == 0xFFFF ? Plp() : Short()); }
            case 0x63: case 0x23: case 0x22:
                {
                    I32(); if (t != 0x22) Take(5);
                    int tp = B(); if (tp == 0) return (new(K.Str), null);
                    Take(tp); Take(8); int n = I32(); var d = Take(n);
                    return t == 0x22 ? (new(K.Bin), d) : (new(K.Str), t == 0x63 ? Encoding.Unicode.GetString(d) : Encoding.Latin1.GetString(d));
                }
            // Parameter types not handled here, such as sql_variant, throw instead of being read,
            // although SQL Server accepts them.
            default: throw new NotSupportedException($"TDS type 0x{t:X2}");
        }
    }

    int Date3() { int d = B() | (B() << 8) | (B() << 16); return d; }
    long TimeTicks(int n, int scale)
    {
        long v = 0; for (int i = 0; i < n; i++) v |= (long)B() << (8 * i);
        for (int i = scale; i < 7; i++) v *= 10;
        return v;
    }
    byte[]? Short() { int n = U16(); return n == 0xFFFF ? null : Take(n); }
    byte[]? Plp()
    {
        long total = I64(); if (total == -1) return null;
        var ms = new MemoryStream();
        while (true) { int n = I32(); if (n == 0) break; ms.Write(Take(n)); }
        return ms.ToArray();
    }
}
