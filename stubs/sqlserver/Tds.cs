// Stands in for Microsoft SQL Server: the TDS 7.4 protocol side (prelogin, login, batches, RPC,
// transaction requests, attention) and the token stream written back to System.Data.SqlClient.
using System.Net.Sockets;
using System.Numerics;
using System.Text;

namespace SqlServerStub;

/// <summary>One client connection: reads TDS messages and answers them through a Session.</summary>
class TdsConnection
{
    readonly TcpClient client;
    readonly Stream ns;
    readonly Server server;
    Session session;
    int packetSize = 4096;
    long txId;

    public TdsConnection(Server server, TcpClient client) { this.server = server; this.client = client; ns = client.GetStream(); }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, status, data) = ReadMessage();
                if (type < 0) break;
                var w = new TokenWriter();
                if (session != null && (status & 0x18) != 0) session.Reset();
                switch (type)
                {
                    case 18: Send(4, PreloginReply()); continue;
                    case 16: Login(data, w); break;
                    case 1: { int p = HeadersLength(data); session.Batch(Encoding.Unicode.GetString(data, p, data.Length - p), null, w); break; }
                    case 3: Rpc(data, w); break;
                    case 14: Transaction(data, w); break;
                    // An attention is only acknowledged. Each batch runs to completion before the
                    // next message is read, so nothing is cancelled part-way, as SQL Server would
                    // do.
                    case 6: w.Done(0xFD, 0x20, 0, 0); break;
                    // Message types not listed above, bulk load included, get error 50000 here,
                    // while SQL Server accepts bulk load.
                    default: w.Error(50000, "Unsupported TDS packet type " + type); w.Done(0xFD, 2, 0, 0); break;
                }
                Send(4, w.ToArray());
            }
        }
        catch (IOException) { }
        catch (ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { session?.Dispose(); client.Close(); }
    }

    (int type, int status, byte[] data) ReadMessage()
    {
        var ms = new MemoryStream();
        int type = -1, first = -1;
        var h = new byte[8];
        while (true)
        {
            if (!ReadFull(h, 8)) return (-1, 0, null);
            type = h[0];
            if (first < 0) first = h[1];
            int len = (h[2] << 8 | h[3]) - 8;
            var body = new byte[len];
            if (!ReadFull(body, len)) return (-1, 0, null);
            ms.Write(body);
            if ((h[1] & 1) != 0) return (type, first, ms.ToArray());
        }
    }

    bool ReadFull(byte[] b, int n)
    {
        for (int o = 0; o < n;) { int r = ns.Read(b, o, n - o); if (r <= 0) return false; o += r; }
        return true;
    }

    void Send(byte type, byte[] data)
    {
        int max = packetSize - 8, off = 0, id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            bool last = off + n >= data.Length;
            var p = new byte[n + 8];
            p[0] = type; p[1] = (byte)(last ? 1 : 0); p[2] = (byte)((n + 8) >> 8); p[3] = (byte)(n + 8); p[6] = (byte)id++;
            Buffer.BlockCopy(data, off, p, 8, n);
            ns.Write(p);
            off += n;
        } while (off < data.Length);
        ns.Flush();
    }

    static byte[] PreloginReply()
    {
        // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator.
        byte[][] opts = { new byte[] { 11, 0, 0x08, 0x34, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[4], new byte[] { 0 } };
        var ms = new MemoryStream();
        int off = opts.Length * 5 + 1;
        for (int i = 0; i < opts.Length; i++)
        {
            ms.Write(new[] { (byte)i, (byte)(off >> 8), (byte)off, (byte)0, (byte)opts[i].Length });
            off += opts[i].Length;
        }
        ms.WriteByte(0xFF);
        foreach (var o in opts) ms.Write(o);
        return ms.ToArray();
    }

    /// <summary>
    /// Only the packet size and database name are read from the login record. The user name and
    /// password are ignored, so any login to an existing database succeeds, unlike SQL Server,
    /// which checks the credentials and fails with error 18456.
    /// </summary>
    void Login(byte[] d, TokenWriter w)
    {
        int size = BitConverter.ToInt32(d, 8);
        string Str(int at) { int o = BitConverter.ToUInt16(d, at), n = BitConverter.ToUInt16(d, at + 2); return Encoding.Unicode.GetString(d, o, n * 2); }
        string db = Str(68);
        if (db == "") db = "master";
        if (!server.Exists(db))
        {
            w.Error(4060, $"Cannot open database \"{db}\" requested by the login. The login failed.", 11);
            w.Done(0xFD, 2, 0, 0);
            return;
        }
        session = new Session(server, server.Canonical(db), w);
        w.EnvChange(1, session.Db, "master");
        w.EnvCollation();
        w.EnvChange(2, "us_english", "");
        if (size >= 512 && size <= 32767) packetSize = size;
        w.EnvChange(4, packetSize.ToString(), "4096");
        var ack = new TokenWriter();
        ack.B(1); ack.Raw(new byte[] { 0x74, 0, 0, 4 }); ack.BVarchar("Microsoft SQL Server"); ack.Raw(new byte[] { 11, 0, 0x08, 0x34 });
        var a = ack.ToArray();
        w.B(0xAD); w.U16(a.Length); w.Raw(a);
        w.Done(0xFD, 0, 0, 0);
    }

    static int HeadersLength(byte[] d)
    {
        int n = d.Length >= 4 ? BitConverter.ToInt32(d, 0) : 0;
        return n < 0 || n > d.Length ? 0 : n;
    }

    void Rpc(byte[] d, TokenWriter w)
    {
        var r = new TdsReader(d);
        r.Pos = HeadersLength(d);
        int nameLen = r.U16();
        // Of the numbered system procedures only sp_executesql is recognized. Any other id, such
        // as sp_prepare or sp_execute, becomes "?", while SQL Server runs them.
        string proc = nameLen == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "?") : r.Str(nameLen);
        r.U16();
        var args = new List<(string name, Param p)>();
        while (r.Pos < d.Length && d[r.Pos] != 0x80 && d[r.Pos] != 0xFF)
        {
            string name = r.Str(r.B());
            r.B();
            args.Add((name, r.Param()));
        }
        if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) && args.Count > 0)
        {
            var ps = new Dictionary<string, Param>(StringComparer.OrdinalIgnoreCase);
            foreach (var (n, p) in args.Skip(2)) ps[n] = p;
            session.Batch(Convert.ToString(args[0].p.Value), ps, w);
        }
        else
        {
            var ps = new Dictionary<string, Param>(StringComparer.OrdinalIgnoreCase);
            foreach (var (n, p) in args) ps[n] = p;
            session.Batch("EXEC " + proc + " " + string.Join(", ", args.Select(a => a.name + " = " + a.name)), ps, w);
        }
    }

    void Transaction(byte[] d, TokenWriter w)
    {
        int p = HeadersLength(d);
        // Only begin, commit and rollback act. Any other request, such as a savepoint, gets a
        // success DONE with nothing done, and the isolation level sent with a begin is not read.
        int req = BitConverter.ToUInt16(d, p);
        // Any failure is reported as error 3902 carrying the exception text, whatever its cause,
        // where SQL Server uses a number for each case.
        try
        {
            if (req == 5) { session.BeginTran(); w.EnvTran(8, ++txId, true); }
            else if (req == 7 || req == 8)
            {
                if (req == 7) session.CommitTran(); else session.RollbackTran();
                w.EnvTran(req == 7 ? 9 : 10, txId, false);
                int nl = d[p + 2];
                if (d.Length > p + 3 + nl * 2 && d[p + 3 + nl * 2] != 0) { session.BeginTran(); w.EnvTran(8, ++txId, true); }
            }
            w.Done(0xFD, 0, 0, 0);
        }
        catch (Exception e) { w.Error(3902, e.Message); w.Done(0xFD, 2, 0, 0); }
    }
}

/// <summary>A parameter or variable value with its SQL Server type.</summary>
class Param
{
    public SqlType Type;
    public object Value;
    public Param(SqlType t, object v) { Type = t; Value = v; }
}

/// <summary>Reads RPC parameter values (TYPE_INFO + value) as SqlClient sends them.</summary>
class TdsReader
{
    readonly byte[] d;
    public int Pos;
    static readonly Encoding Ansi = Encoding.GetEncoding(1252);
    public TdsReader(byte[] d) { this.d = d; }
    public byte B() => d[Pos++];
    public int U16() { int v = BitConverter.ToUInt16(d, Pos); Pos += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(d, Pos); Pos += 4; return v; }
    public byte[] Bytes(int n) { var b = d.AsSpan(Pos, n).ToArray(); Pos += n; return b; }
    public string Str(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));

    byte[] Plp()
    {
        ulong total = BitConverter.ToUInt64(d, Pos); Pos += 8;
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        for (int n; (n = I32()) != 0;) ms.Write(Bytes(n));
        return ms.ToArray();
    }

    public Param Param()
    {
        byte t = B();
        switch (t)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24:
                {
                    int max = B(), n = B();
                    var b = Bytes(n);
                    SqlType st = t switch
                    {
                        0x26 => new SqlType(max == 8 ? "bigint" : max == 2 ? "smallint" : max == 1 ? "tinyint" : "int"),
                        0x68 => new SqlType("bit"), 0x6D => new SqlType("float"), 0x6F => new SqlType("datetime"),
                        0x6E => new SqlType("decimal", 0, 19, 4), _ => new SqlType("uniqueidentifier"),
                    };
                    if (n == 0) return new Param(st, null);
                    object v = t switch
                    {
                        0x26 => n == 8 ? BitConverter.ToInt64(b) : n == 4 ? BitConverter.ToInt32(b) : n == 2 ? BitConverter.ToInt16(b) : (object)(int)b[0],
                        0x68 => b[0] != 0,
                        0x6D => n == 8 ? BitConverter.ToDouble(b) : BitConverter.ToSingle(b),
                        0x6F => n == 8 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
                                       : new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2)),
                        0x6E => n == 8 ? ((long)BitConverter.ToInt32(b) << 32 | BitConverter.ToUInt32(b, 4)) / 10000m : BitConverter.ToInt32(b) / 10000m,
                        _ => new Guid(b).ToString(),
                    };
                    return new Param(st, v);
                }
            case 0x6A: case 0x6C:
                {
                    B(); int prec = B(), scale = B(), n = B();
                    var st = new SqlType("decimal", 0, prec, scale);
                    if (n == 0) return new Param(st, null);
                    int sign = B();
                    var mag = new BigInteger(Bytes(n - 1), isUnsigned: true);
                    decimal v = (decimal)mag / (decimal)BigInteger.Pow(10, scale);
                    return new Param(st, sign == 1 ? v : -v);
                }
            case 0x28:
                {
                    int n = B();
                    if (n == 0) return new Param(new SqlType("date"), null);
                    var b = Bytes(3);
                    return new Param(new SqlType("date"), new DateTime(1, 1, 1).AddDays(b[0] | b[1] << 8 | b[2] << 16));
                }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = B(), n = B();
                    var st = new SqlType(t == 0x29 ? "time" : "datetime2");
                    if (n == 0) return new Param(st, null);
                    var b = Bytes(n);
                    int tl = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long ticks = 0;
                    for (int i = tl - 1; i >= 0; i--) ticks = ticks << 8 | b[i];
                    for (int i = scale; i < 7; i++) ticks *= 10;
                    if (t == 0x29) return new Param(st, new DateTime(ticks));
                    var date = new DateTime(1, 1, 1).AddDays(b[tl] | b[tl + 1] << 8 | b[tl + 2] << 16).AddTicks(ticks);
                    if (t == 0x2B) date = date.AddMinutes(BitConverter.ToInt16(b, tl + 3));
                    return new Param(st, date);
                }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                {
                    int max = U16();
                    bool bin = t == 0xA5 || t == 0xAD, uni = t == 0xE7 || t == 0xEF;
                    if (!bin) Pos += 5;
                    byte[] b;
                    if (max == 0xFFFF) b = Plp();
                    else { int n = U16(); b = n == 0xFFFF ? null : Bytes(n); }
                    string name = t switch { 0xE7 => "nvarchar", 0xEF => "nchar", 0xA7 => "varchar", 0xAF => "char", _ => "varbinary" };
                    var st = new SqlType(name, max == 0xFFFF ? -1 : uni ? max / 2 : max);
                    if (b == null) return new Param(st, null);
                    return new Param(st, bin ? b : uni ? Encoding.Unicode.GetString(b) : Ansi.GetString(b));
                }
            case 0x23: case 0x63: case 0x22:
                {
                    I32();
                    if (t != 0x22) Pos += 5;
                    int n = I32();
                    var st = new SqlType(t == 0x22 ? "varbinary" : t == 0x23 ? "text" : "ntext", -1);
                    if (n == -1) return new Param(st, null);
                    var b = Bytes(n);
                    return new Param(st, t == 0x22 ? b : t == 0x63 ? Encoding.Unicode.GetString(b) : Ansi.GetString(b));
                }
            case 0x38: return new Param(new SqlType("int"), I32());
            case 0x7F: { var v = BitConverter.ToInt64(d, Pos); Pos += 8; return new Param(new SqlType("bigint"), v); }
            case 0x32: return new Param(new SqlType("bit"), B() != 0);
            case 0x1F: return new Param(new SqlType("int"), null);
            default: throw new Exception($"Unsupported parameter type 0x{t:X2}");
        }
    }
}

/// <summary>A result column as sent in COLMETADATA.</summary>
class Column
{
    public string Name;
    public SqlType Type;
    public bool Identity;
}

/// <summary>Builds the token stream of one reply.</summary>
class TokenWriter
{
    readonly MemoryStream ms = new();
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    public byte[] ToArray() => ms.ToArray();
    public void B(int b) => ms.WriteByte((byte)b);
    public void U16(int v) { B(v); B(v >> 8); }
    public void I32(int v) => ms.Write(BitConverter.GetBytes(v));
    public void I64(long v) => ms.Write(BitConverter.GetBytes(v));
    public void Raw(byte[] b) => ms.Write(b);
    public void BVarchar(string s) { B(s.Length); Raw(Encoding.Unicode.GetBytes(s)); }
    public void UsVarchar(string s) { U16(s.Length); Raw(Encoding.Unicode.GetBytes(s)); }

    public void EnvChange(int type, string nv, string ov)
    {
        B(0xE3); U16(3 + (nv.Length + ov.Length) * 2); B(type); BVarchar(nv); BVarchar(ov);
    }

    public void EnvCollation() { B(0xE3); U16(8); B(7); B(5); Raw(Collation); B(0); }

    public void EnvTran(int type, long id, bool begin)
    {
        B(0xE3); U16(11); B(type);
        if (begin) { B(8); I64(id); B(0); } else { B(0); B(8); I64(id); }
    }

    public void Done(int token, int status, int cmd, long count)
    {
        B(token); U16(status); U16(cmd); I64(count);
    }

    public void Error(int number, string msg, int cls = 16)
    {
        if (msg.Length > 4000) msg = msg[..4000];
        var t = new TokenWriter();
        // The server name is always "stub", the procedure name empty and the line number 1, where
        // SQL Server reports its own name and the line of the failing statement.
        t.I32(number); t.B(1); t.B(cls); t.UsVarchar(msg); t.BVarchar("stub"); t.BVarchar(""); t.I32(1);
        var b = t.ToArray();
        B(0xAA); U16(b.Length); Raw(b);
    }

    public void ReturnStatus(int v) { B(0x79); I32(v); }

    public void ColMetadata(IList<Column> cols)
    {
        B(0x81); U16(cols.Count);
        foreach (var c in cols)
        {
            I32(0);
            U16(c.Identity ? 0x11 : 0x09);
            var t = c.Type;
            switch (t.Kind)
            {
                case 'i': B(0x26); B(t.IntSize); break;
                case 'b': B(0x68); B(1); break;
                case 'f': B(0x6D); B(8); break;
                case 'n': B(0x6A); B(DecLen(t.Prec)); B(t.Prec); B(t.Scale); break;
                case 'd': B(0x6F); B(8); break;
                case 'D': B(0x28); break;
                case 'x': B(0xA5); U16(t.Len < 0 || t.Len > 8000 ? 0xFFFF : t.Len); break;
                // Every type not matched above is announced as nvarchar with this fixed collation
                // and sent as UTF-16 text, where SQL Server uses each type's own TDS format.
                default: B(0xE7); U16(t.Len < 0 || t.Len > 4000 ? 0xFFFF : Math.Max(1, t.Len) * 2); Raw(Collation); break;
            }
            BVarchar(c.Name ?? "");
        }
    }

    static int DecLen(int p) => p <= 9 ? 5 : p <= 19 ? 9 : p <= 28 ? 13 : 17;

    public void Row(IList<Column> cols, object[] row)
    {
        B(0xD1);
        for (int i = 0; i < cols.Count; i++) Value(cols[i].Type, row[i]);
    }

    void Value(SqlType t, object v)
    {
        bool plp = (t.Kind == 's' && (t.Len < 0 || t.Len > 4000)) || (t.Kind == 'x' && (t.Len < 0 || t.Len > 8000));
        if (v == null)
        {
            if (plp) I64(-1);
            else if (t.Kind == 's' || t.Kind == 'x') U16(0xFFFF);
            else B(0);
            return;
        }
        switch (t.Kind)
        {
            case 'i':
                B(t.IntSize);
                long l = Convert.ToInt64(v);
                for (int i = 0; i < t.IntSize; i++) B((int)(l >> (8 * i)));
                break;
            case 'b': B(1); B(Convert.ToBoolean(v) ? 1 : 0); break;
            case 'f': B(8); ms.Write(BitConverter.GetBytes(Convert.ToDouble(v))); break;
            case 'n':
                {
                    int len = DecLen(t.Prec);
                    decimal dv = Math.Round(Convert.ToDecimal(v), t.Scale, MidpointRounding.AwayFromZero);
                    var mag = BigInteger.Abs(new BigInteger(dv * (decimal)Math.Pow(10, t.Scale)));
                    var bytes = mag.ToByteArray(isUnsigned: true);
                    B(len); B(dv < 0 ? 0 : 1);
                    for (int i = 0; i < len - 1; i++) B(i < bytes.Length ? bytes[i] : 0);
                    break;
                }
            case 'd':
                {
                    var dt = (DateTime)v;
                    int days = (dt.Date - new DateTime(1900, 1, 1)).Days;
                    long ticks = (long)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3);
                    if (ticks >= 25920000) { days++; ticks = 0; }
                    B(8); I32(days); I32((int)ticks);
                    break;
                }
            case 'D':
                {
                    int days = (((DateTime)v).Date - new DateTime(1, 1, 1)).Days;
                    B(3); B(days); B(days >> 8); B(days >> 16);
                    break;
                }
            default:
                {
                    byte[] b = v as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                    if (plp) { I64(b.Length); if (b.Length > 0) { I32(b.Length); Raw(b); } I32(0); }
                    else { U16(b.Length); Raw(b); }
                    break;
                }
        }
    }
}
