// Stand-in for Microsoft SQL Server / Azure SQL (the project's database server). Listens for TDS on
// 127.0.0.1 and runs the T-SQL the project sends on a SQLite database file.
// Usage: SqlServer [port=1433] [database file=valrolia-demo.sqlite]
// A new file starts from the shipped schema (003_ctxDBS/sql) and the demo data (demo.sql).
using System.Buffers.Binary;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

public static class Program
{
    public static void Main(string[] args)
    {
        int port = args.Length > 0 ? int.Parse(args[0]) : 1433;
        string db = args.Length > 1 ? args[1] : "valrolia-demo.sqlite";
        var engine = new Engine(db);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, database {Path.GetFullPath(db)}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            var t = new Thread(() => new Session(client, engine).Run()) { IsBackground = true };
            t.Start();
        }
    }
}

public class Session
{
    readonly TcpClient client; readonly NetworkStream ns; readonly Engine engine;
    public int TranCount; public long TranId;
    const int PacketSize = 4096;
    public Session(TcpClient c, Engine e) { client = c; ns = c?.GetStream()!; engine = e; }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, status, data) = ReadMessage();
                if (type < 0) break;
                var w = new TdsWriter();
                if ((status & 0x08) != 0) lock (engine) engine.ResetSession(this);
                switch (type)
                {
                    case 0x12: PreLogin(w); break;
                    case 0x10: Login(w); break;
                    case 0x01: engine.Serve(this, w, () => engine.Batch(this, SqlText(data), w)); break;
                    case 0x03: engine.Serve(this, w, () => Rpc(data, w)); break;
                    case 0x0E: engine.Serve(this, w, () => Tm(data, w)); break;
                    case 0x06: w.Done(0xFD, TdsWriter.Attn, 0); break;
                    default: w.Message(true, 40000, 16, $"Unsupported TDS packet type {type}"); w.Done(0xFD, TdsWriter.Error, 0); break;
                }
                if (type != 0x12 && type != 0x06) w.EndResponse();
                Send(w.Ms.ToArray());
            }
        }
        catch (IOException) { }
        catch (Exception ex) { Console.Error.WriteLine(ex); }
        finally { lock (engine) engine.ResetSession(this); client.Close(); }
    }

    (int, int, byte[]) ReadMessage()
    {
        var ms = new MemoryStream(); int type = -1, status = 0, first = -1;
        var hdr = new byte[8];
        while (true)
        {
            if (!Fill(hdr)) return (-1, 0, Array.Empty<byte>());
            type = hdr[0]; if (first < 0) first = hdr[1];
            int len = BinaryPrimitives.ReadUInt16BigEndian(hdr.AsSpan(2));
            var body = new byte[len - 8];
            if (!Fill(body)) return (-1, 0, Array.Empty<byte>());
            ms.Write(body);
            if ((hdr[1] & 1) != 0) break;
        }
        status = first;
        return (type, status, ms.ToArray());
    }

    bool Fill(byte[] b)
    {
        int got = 0;
        while (got < b.Length) { int n = ns.Read(b, got, b.Length - got); if (n <= 0) return false; got += n; }
        return true;
    }

    void Send(byte[] data)
    {
        int pos = 0; byte id = 1;
        do
        {
            int n = Math.Min(PacketSize - 8, data.Length - pos);
            var pk = new byte[n + 8];
            pk[0] = 0x04; pk[1] = (byte)(pos + n >= data.Length ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(pk.AsSpan(2), (ushort)(n + 8));
            // Every session writes the same fixed SPID into each packet header, whereas SQL Server
            // writes the session's own id.
            pk[4] = 0; pk[5] = 51; pk[6] = id++; pk[7] = 0;
            Array.Copy(data, pos, pk, 8, n);
            ns.Write(pk);
            pos += n;
        } while (pos < data.Length);
    }

    // PRELOGIN reply: version, no encryption (the project's connection strings carry Encrypt=False).
    static void PreLogin(TdsWriter w)
    {
        byte[][] opts = { new byte[] { 16, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, Array.Empty<byte>(), new byte[] { 0 } };
        byte[] tokens = { 0, 1, 2, 3, 4 };
        int off = tokens.Length * 5 + 1;
        foreach (var (tok, i) in tokens.Select((t, i) => (t, i)))
        {
            w.B(tok); w.B((byte)(off >> 8)); w.B((byte)off); w.B(0); w.B((byte)opts[i].Length); off += opts[i].Length;
        }
        w.B(0xFF);
        foreach (var o in opts) w.Bytes(o);
    }

    /// <summary>
    /// The client's login record is never read, so no user or password is checked and the database
    /// is always reported as 'valrolia'. SQL Server authenticates the login and switches to the
    /// requested database.
    /// </summary>
    void Login(TdsWriter w)
    {
        w.EnvChange(1, "valrolia", "master");
        w.Message(false, 5701, 0, "Changed database context to 'valrolia'.");
        w.EnvChangeBytes(7, new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }, Array.Empty<byte>());
        // The packet size is fixed at 4096 and reported as both the old and the new value, whereas
        // SQL Server negotiates it from the size the client asks for.
        w.EnvChange(4, PacketSize.ToString(), PacketSize.ToString());
        w.Sized(0xAD, t =>
        {
            t.B(1); t.B(0x74); t.B(0); t.B(0); t.B(4);
            t.BVarChar("Microsoft SQL Server"); t.B(16); t.B(0); t.B(0x07); t.B(0xD0);
        });
        w.Done(0xFD, 0, 0);
    }

    static int SkipHeaders(byte[] data) => BinaryPrimitives.ReadInt32LittleEndian(data);
    static string SqlText(byte[] data) { int h = SkipHeaders(data); return Encoding.Unicode.GetString(data, h, data.Length - h); }

    void Rpc(byte[] data, TdsWriter w)
    {
        var r = new TdsReader(data, SkipHeaders(data));
        while (!r.Eof)
        {
            int nl = r.U16();
            string name = nl == 0xFFFF ? r.U16() switch { 10 => "sp_executesql", 12 => "sp_prepexec", int x => "#" + x } : r.Chars(nl);
            r.U16();
            var ps = new List<RpcParam>();
            while (!r.Eof && r.Pos < data.Length && data[r.Pos] != 0x80 && data[r.Pos] != 0xFF && data[r.Pos] != 0xFE)
            {
                string pn = r.BVarChar(); byte st = r.B();
                var (ty, v) = r.TypedValue();
                ps.Add(new RpcParam(pn, (st & 1) != 0, ty, v));
            }
            engine.Rpc(this, name, ps, w);
            if (!r.Eof) r.B();
        }
    }

    // Transaction manager requests: begin (5), commit (7), rollback (8).
    void Tm(byte[] data, TdsWriter w)
    {
        var r = new TdsReader(data, SkipHeaders(data));
        int req = r.U16();
        try
        {
            if (req == 5) engine.BeginTran(this, w);
            else if (req == 7) engine.CommitTran(this, w);
            else if (req == 8) engine.RollbackTran(this, w);
            // Any other request code, such as a savepoint, gets a plain success DONE and changes
            // nothing here, unlike SQL Server.
            w.Done(0xFD, 0, 0);
        }
        catch (SqlError e) { w.Message(true, e.Number, 16, e.Message); w.Done(0xFD, TdsWriter.Error, 0); }
    }
}

public record RpcParam(string Name, bool Output, ColType Type, object? Value);

public class SqlError : Exception
{
    public int Number; public byte Class;
    public SqlError(int number, string msg, byte cls = 16) : base(msg) { Number = number; Class = cls; }
}
