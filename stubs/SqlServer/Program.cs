// Stand-in for Microsoft SQL Server, which the booking application reaches through
// System.Data.SqlClient. A small TDS 7.4 server on 127.0.0.1: each database named at login is
// the SQLite file <folder>/<name>.db, made on first use; any user and password are accepted.
// Session.cs runs the T-SQL, Translator.cs turns it into SQLite.
//   dotnet SqlServer.dll <port> <data-folder>
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

static class Program
{
    static void Main(string[] args)
    {
        int port = int.Parse(args[0]);
        string folder = Path.GetFullPath(args.Length > 1 ? args[1] : ".");
        Directory.CreateDirectory(folder);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port + ", databases in " + folder);
        while (true)
        {
            TcpClient client = listener.AcceptTcpClient();
            new Thread(() => new Connection(client, folder).Run()) { IsBackground = true }.Start();
        }
    }
}

class Column
{
    public string Name;
    public char Kind;    // as Schema.Kind
    public int Scale;
    public bool Max;
}

// One client connection: packets in, token streams out. Idle connections stay open for the pool.
class Connection
{
    // PRELOGIN options VERSION, ENCRYPTION (2: not supported, so no TLS), INSTOPT, THREADID, MARS
    static readonly byte[] PreloginReply = Convert.FromHexString("00001A00060100200001020021000103002200000400220001FF100007D00000020000");
    readonly TcpClient client;
    readonly Stream net;
    readonly string folder;
    Session session;

    public Connection(TcpClient client, string folder)
    {
        this.client = client;
        net = client.GetStream();
        this.folder = folder;
    }

    public void Run()
    {
        try
        {
            byte[] msg;
            while ((msg = Read(out int type, out int status)) != null)
            {
                // On a reset-connection request this stub only rolls back an open transaction and
                // goes back to the login database (see Session.Reset); SQL Server also drops
                // temporary objects and restores the session's settings.
                if ((status & 0x08) != 0) session?.Reset();
                switch (type)
                {
                    case 0x12: Send(PreloginReply); break;
                    case 0x10: Login(msg); break;
                    case 0x01: Send(session.Batch(Encoding.Unicode.GetString(msg, Headers(msg), msg.Length - Headers(msg)), null)); break;
                    case 0x03: Rpc(msg); break;
                    // Only the request type is read; a begin request's isolation level and
                    // transaction name are ignored, so every transaction is SQLite's BEGIN
                    // IMMEDIATE rather than the level SQL Server would apply.
                    case 0x0E: Send(session.Transaction(msg[Headers(msg)] | msg[Headers(msg) + 1] << 8)); break;
                    case 0x06: { var t = new Tds(); t.Done(0x20, 0, 0); Send(t.Finish(false)); break; }
                }
            }
        }
        catch (Exception e) when (e is IOException || e is SocketException || e is ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally
        {
            session?.Dispose();
            client.Close();
        }
    }

    static int Headers(byte[] msg) => BitConverter.ToInt32(msg, 0);

    // one message: packets up to the one with the end-of-message bit
    byte[] Read(out int type, out int status)
    {
        var body = new MemoryStream();
        type = status = 0;
        var h = new byte[8];
        for (bool first = true; ; first = false)
        {
            if (!Fill(h)) return null;
            if (first) { type = h[0]; status = h[1]; }
            var p = new byte[(h[2] << 8 | h[3]) - 8];
            if (!Fill(p)) return null;
            body.Write(p, 0, p.Length);
            if ((h[1] & 1) != 0) return body.ToArray();
        }
    }

    bool Fill(byte[] b)
    {
        for (int n = 0, r; n < b.Length; n += r)
            if ((r = net.Read(b, n, b.Length - n)) <= 0) return false;
        return true;
    }

    void Send(byte[] payload)
    {
        const int size = 4096 - 8;
        byte id = 1;
        for (int at = 0; ; at += size, id++)
        {
            int n = Math.Min(size, payload.Length - at);
            bool last = at + n >= payload.Length;
            net.Write(new byte[] { 4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id, 0 }, 0, 8);
            net.Write(payload, at, n);
            if (last) return;
        }
    }

    void Login(byte[] m)
    {
        int offset = BitConverter.ToUInt16(m, 68), length = BitConverter.ToUInt16(m, 70);
        string db = Encoding.Unicode.GetString(m, offset, length * 2);
        var t = new Tds();
        try
        {
            session = new Session(folder, db);
        }
        catch (SqlError e)
        {
            t.Error(4060, "Cannot open database \"" + db + "\" requested by the login. " + e.Message);
            Send(t.Finish(true));
            return;
        }
        t.EnvDatabase(session.Db, "master");
        t.U8(0xE3); t.U16(8); t.U8(7); t.U8(5); t.Bytes(Tds.Collation); t.U8(0);
        t.U8(0xAD); t.U16(28); t.U8(1); t.Bytes(new byte[] { 0x74, 0, 0, 4 }); t.BVarChar("SqlServer"); t.Bytes(new byte[] { 16, 0, 0, 1 });
        // The packet size is always reported as 4096, whatever the login asked for, and Send cuts
        // replies to that size; SQL Server grants the requested size within its configured limits.
        t.U8(0xE3); t.U16(19); t.U8(4); t.BVarChar("4096"); t.BVarChar("4096");
        Send(t.Finish(false));
    }

    // RPC: sp_executesql (ProcID 10) with the statement, its declarations, then the parameters
    void Rpc(byte[] m)
    {
        var r = new Reader(m, Headers(m));
        int nameLength = r.U16();
        string proc = nameLength == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "?") : r.Text(nameLength * 2);
        r.U16();
        var values = new List<KeyValuePair<string, Var>>();
        try
        {
            // Only sp_executesql is run, whether named or given as ProcID 10; any other procedure,
            // including the system procedures SQL Server provides, gets error 2812 here.
            if (proc.ToLowerInvariant() != "sp_executesql") throw new SqlError(2812, "Could not find stored procedure '" + proc + "'.");
            while (r.Pos < m.Length)
            {
                string name = r.Text(r.U8() * 2).ToLowerInvariant();
                r.U8();
                values.Add(new KeyValuePair<string, Var>(name, r.Value()));
            }
        }
        catch (SqlError e)
        {
            var t = new Tds();
            t.Error(e.Number, e.Message);
            Send(t.Finish(true));
            return;
        }
        var vars = new Dictionary<string, Var>();
        // The parameter declarations at index 1 are skipped, so each value keeps the type the
        // client sent instead of being converted to its declared type as SQL Server does.
        for (int i = 2; i < values.Count; i++) vars[values[i].Key] = values[i].Value;
        Send(session.Batch((string)values[0].Value.Value, vars));
    }
}

// Reads RPC parameter values (TYPE_INFO and data) in the forms the client sends.
class Reader
{
    readonly byte[] b;
    public int Pos;

    public Reader(byte[] b, int pos) { this.b = b; Pos = pos; }

    public int U8() => b[Pos++];
    public int U16() { Pos += 2; return BitConverter.ToUInt16(b, Pos - 2); }
    public long U32() { Pos += 4; return BitConverter.ToUInt32(b, Pos - 4); }
    public string Text(int bytes) { Pos += bytes; return Encoding.Unicode.GetString(b, Pos - bytes, bytes); }
    byte[] Take(int n) { Pos += n; return b.AsSpan(Pos - n, n).ToArray(); }

    static readonly DateTime Base = new DateTime(1900, 1, 1);

    public Var Value()
    {
        int type = U8();
        switch (type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F:   // INTN BITN FLTN DATETIMN
            {
                U8();
                int n = U8();
                byte[] d = Take(n);
                string t = type == 0x26 ? "int" : type == 0x68 ? "bit" : type == 0x6D ? "float" : "datetime";
                if (n == 0) return new Var { Type = t };
                if (type == 0x6D) return new Var { Type = t, Value = n == 4 ? BitConverter.ToSingle(d, 0) : BitConverter.ToDouble(d, 0) };
                if (type == 0x6F)
                    return new Var { Type = t, Value = TSql.Store(Base.AddDays(BitConverter.ToInt32(d, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, 4) * 10 / 3.0))) };
                return new Var { Type = t, Value = n == 1 ? d[0] : n == 2 ? BitConverter.ToInt16(d, 0) : n == 4 ? BitConverter.ToInt32(d, 0) : BitConverter.ToInt64(d, 0) };
            }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF:   // NVARCHAR NCHAR VARCHAR CHAR
            {
                bool max = U16() == 0xFFFF;
                Pos += 5;
                var d = new MemoryStream();
                if (max)
                {
                    if (BitConverter.ToInt64(b, Pos) == -1) { Pos += 8; return new Var { Type = "nvarchar" }; }
                    Pos += 8;
                    for (long chunk; (chunk = U32()) > 0; ) d.Write(Take((int)chunk));
                }
                else
                {
                    int n = U16();
                    if (n == 0xFFFF) return new Var { Type = "nvarchar" };
                    d.Write(Take(n));
                }
                return new Var { Type = "nvarchar", Value = (type < 0xE0 ? Encoding.Latin1 : Encoding.Unicode).GetString(d.ToArray()) };
            }
            case 0x63:   // NTEXT, for a statement over 4000 characters
            {
                U32();
                Pos += 5;
                long n = U32();
                return new Var { Type = "nvarchar", Value = n == 0xFFFFFFFF ? null : Encoding.Unicode.GetString(Take((int)n)) };
            }
        }
        // Parameter types other than those above, such as decimal, uniqueidentifier or varbinary,
        // give error 8016 here, while SQL Server accepts them.
        throw new SqlError(8016, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x" + type.ToString("X2") + " is not supported here.");
    }
}

// Builds the tokens of one reply.
class Tds
{
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    static readonly DateTime Base = new DateTime(1900, 1, 1);
    readonly MemoryStream m = new MemoryStream();
    long lastDone = -1;

    public void U8(int v) => m.WriteByte((byte)v);
    public void U16(int v) { U8(v); U8(v >> 8); }
    public void U32(long v) { U16((int)v); U16((int)(v >> 16)); }
    public void U64(long v) { U32(v); U32(v >> 32); }
    public void Bytes(byte[] b) => m.Write(b, 0, b.Length);
    public void BVarChar(string s) { if (s.Length > 255) s = s.Substring(0, 255); U8(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    void USVarChar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    // every DONE says "more follows"; Finish clears that on the last one
    public void Done(int status, int command, long count)
    {
        lastDone = m.Length;
        U8(0xFD); U16(status | 1); U16(command); U64(count);
    }

    public byte[] Finish(bool error)
    {
        if (error || lastDone < 0 || m.Length != lastDone + 13) Done(error ? 2 : 0, 0, 0);
        byte[] b = m.ToArray();
        b[lastDone + 1] &= 0xFE;
        return b;
    }

    public void Error(int number, string message)
    {
        var e = new Tds();
        e.U32(number); e.U8(1); e.U8(16); e.USVarChar(message); e.BVarChar("SqlServer"); e.BVarChar(""); e.U32(1);
        U8(0xAA); U16((int)e.m.Length); Bytes(e.m.ToArray());
    }

    public void EnvDatabase(string now, string old)
    {
        U8(0xE3); U16(3 + 2 * (now.Length + old.Length)); U8(1); BVarChar(now); BVarChar(old);
    }

    public void EnvTran(int type, long id)
    {
        U8(0xE3); U16(11); U8(type);
        if (type == 8) { U8(8); U64(id); U8(0); }
        else { U8(0); U8(8); U64(id); }
    }

    public void Result(Column[] cols, List<object[]> rows)
    {
        U8(0x81); U16(cols.Length);
        foreach (Column c in cols)
        {
            U32(0); U16(1);   // nullable: the client reads every N-type with a length byte
            switch (c.Kind)
            {
                case 'i': U8(0x26); U8(4); break;
                case 'l': U8(0x26); U8(8); break;
                case 'b': U8(0x68); U8(1); break;
                case 'f': U8(0x6D); U8(8); break;
                case 'd': U8(0x6F); U8(8); break;
                case 'm': U8(0x6C); U8(17); U8(38); U8(c.Scale); break;
                default: U8(0xE7); U16(c.Max ? 0xFFFF : 8000); Bytes(Collation); break;
            }
            BVarChar(c.Name);
        }
        foreach (object[] row in rows)
        {
            U8(0xD1);
            for (int i = 0; i < cols.Length; i++) Value(cols[i], row[i] is DBNull ? null : row[i]);
        }
    }

    void Value(Column c, object v)
    {
        switch (c.Kind)
        {
            case 'i': case 'l': case 'b':
                if (v == null) { U8(0); return; }
                long n = (long)TSql.Int(v);
                if (c.Kind == 'b') { U8(1); U8(n != 0 ? 1 : 0); }
                else if (c.Kind == 'i') { U8(4); U32(n); }
                else { U8(8); U64(n); }
                return;
            case 'f':
                if (v == null) { U8(0); return; }
                U8(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(TSql.Convert("float", v, null))));
                return;
            case 'm':
                if (v == null) { U8(0); return; }
                decimal d = Math.Round(Convert.ToDecimal(TSql.Convert("float", v, null)), c.Scale);
                int[] bits = decimal.GetBits(decimal.Truncate(Math.Abs(d) * (decimal)Math.Pow(10, c.Scale)));
                U8(17); U8(d < 0 ? 0 : 1); U32(bits[0]); U32(bits[1]); U32(bits[2]); U32(0);
                return;
            case 'd':
                DateTime? t = null;
                try { t = TSql.Date(v); } catch (SqlError) { }
                if (t == null) { U8(0); return; }
                long ticks = (long)Math.Round(t.Value.TimeOfDay.TotalMilliseconds * 0.3), day = (t.Value.Date - Base).Days;
                if (ticks == 300 * 86400) { day++; ticks = 0; }
                U8(8); U32(day); U32(ticks);
                return;
        }
        byte[] b = v == null ? null : Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture));
        if (!c.Max) { if (b == null) U16(0xFFFF); else { U16(b.Length); Bytes(b); } return; }
        if (b == null) { U64(-1); return; }
        U64(b.Length);
        if (b.Length > 0) { U32(b.Length); Bytes(b); }
        U32(0);
    }
}
