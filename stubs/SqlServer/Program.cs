// Stand-in for Microsoft SQL Server, which cannot run on these machines. A small TDS 7.4 server on
// 127.0.0.1:1433, written from the public MS-TDS protocol description, that lets System.Data.SqlClient
// clients work against MariaDB on 127.0.0.1:3306 (user netlib): PRELOGIN (no encryption), LOGIN7 (any
// login; the login's database is the MariaDB database), SQL batches (text sent to MariaDB as it is), RPC
// calls of stored procedures (CALL, parameters matched by name, '@' dropped, missing ones NULL),
// sp_executesql (@name parameters), transaction begin/commit/rollback requests, typed result sets, row
// counts, and MariaDB errors as TDS ERROR tokens. One MariaDB connection per client.
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using MySqlConnector;
using T = MySqlConnector.MySqlDbType;

// Listens on the loopback TDS port and gives each accepted client its own background thread and
// Session, which serves it through one MariaDB connection. Unlike SQL Server, it runs no T-SQL
// itself, passes batch text to MariaDB almost unchanged and offers no encryption.
Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
var listener = new TcpListener(IPAddress.Loopback, 1433);
listener.Start();
Console.WriteLine("SQL Server stand-in (TDS -> MariaDB) on " + listener.LocalEndpoint);
while (true)
{
    var client = listener.AcceptTcpClient();
    new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
}

class Col { public string Name = ""; public byte T; public int Len; public byte P, S; }
record Par(string Name, object Value);

class Rd(byte[] d)
{
    public byte[] D = d; public int Pos;
    public byte U8() => D[Pos++];
    public int U16() { Pos += 2; return D[Pos - 2] | D[Pos - 1] << 8; }
    public long Int(int n) { long v = 0; for (int i = n - 1; i >= 0; i--) v = v << 8 | D[Pos + i]; Pos += n; return v; }
    public byte[] Bytes(int n) { Pos += n; return D[(Pos - n)..Pos]; }
    public string Str(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));
    public string BVar() => Str(U8());
    public void SkipHeaders() => Pos = (int)Int(4); // ALL_HEADERS: total length comes first
}

class Session(TcpClient tc)
{
    const byte INTN = 0x26, BITN = 0x68, FLTN = 0x6D, DECN = 0x6A, NUMN = 0x6C, DTN = 0x6F, DATEN = 0x28, TIMEN = 0x29,
        DT2N = 0x2A, DTON = 0x2B, NVC = 0xE7, NCHAR = 0xEF, VC = 0xA7, CHAR = 0xAF, VB = 0xA5,
        BIN = 0xAD, TEXT = 0x23, NTEXT = 0x63, IMAGE = 0x22;
    static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34]; // SQL_Latin1_General_CP1_CI_AS
    static readonly Encoding Ansi = Encoding.GetEncoding(1252);
    static readonly DateTime Y1900 = new(1900, 1, 1);
    NetworkStream ns; readonly MemoryStream o = new(); int pkt = 4096; byte pid;
    MySqlConnection db; long tran;

    public void Run()
    {
        try
        {
            using (tc)
            {
                ns = tc.GetStream();
                while (true)
                {
                    var h = new byte[8]; var msg = new MemoryStream(); byte type = 0, status = 0; bool first = true;
                    do
                    {
                        ns.ReadExactly(h);
                        var b = new byte[(h[2] << 8 | h[3]) - 8]; ns.ReadExactly(b); msg.Write(b);
                        if (first) { type = h[0]; status = h[1]; first = false; }
                    } while ((h[1] & 1) == 0);
                    if (!Handle(type, status, msg.ToArray())) return;
                }
            }
        }
        catch (Exception e) when (e is IOException or EndOfStreamException or SocketException) { }
        catch (Exception e) { Console.WriteLine(e); }
        finally { db?.Dispose(); }
    }

    bool Handle(byte type, byte status, byte[] d)
    {
        if (type == 18) { Prelogin(); return true; }
        if (type == 16) return Login(d);
        if (type == 6) { Done(0xFD, 0x20, 0, 0); Send(true); return true; } // attention: all was sent already
        bool rpc = type == 3;
        try
        {
            // Only the open transaction is rolled back here. SQL Server's connection reset also
            // clears other session state, such as SET options and temporary tables, but that state
            // stays on the MariaDB connection.
            if ((status & 0x08) != 0) Exec("ROLLBACK"); // reset connection (pool reuse): drop the transaction
            var r = new Rd(d); r.SkipHeaders();
            if (type == 1) Batch(Encoding.Unicode.GetString(d, r.Pos, d.Length - r.Pos));
            else if (rpc) Rpc(r);
            else if (type == 14) TranRequest(r);
            else throw new NotSupportedException("TDS packet type " + type);
        }
        catch (Exception e)
        {
            if (e is not MySqlException) Console.WriteLine(e);
            // The error number is MariaDB's own, or 50000 for other failures, and the class is
            // always 16 and the state always 1. These are not the numbers and severities SQL
            // Server would report.
            Error(e is MySqlException m ? m.Number : 50000, e.Message);
            Done((byte)(rpc ? 0xFE : 0xFD), 0x02, 0, 0);
        }
        Send(true);
        return true;
    }

    // ---- output ----
    void B(int v) => o.WriteByte((byte)v);
    void U16(int v) { B(v); B(v >> 8); }
    void LE(long v, int n) { for (int i = 0; i < n; i++, v >>= 8) B((int)v); }
    void BVar(string s) { B(s.Length); o.Write(Encoding.Unicode.GetBytes(s)); }
    void Tok(byte t, Action body)
    {
        B(t); long p = o.Position; U16(0); body();
        long e = o.Position; o.Position = p; U16((int)(e - p - 2)); o.Position = e;
    }
    void Done(byte tok, int status, int cmd, long count) { B(tok); U16(status); U16(cmd); LE(count, 8); }
    void Error(int number, string msg) => Tok(0xAA, () =>
    {
        LE(number, 4); B(1); B(16); U16(msg.Length); o.Write(Encoding.Unicode.GetBytes(msg)); BVar("MariaDB"); BVar(""); LE(1, 4);
    });
    void EnvChange(int type, Action body) => Tok(0xE3, () => { B(type); body(); });

    void Send(bool last) // cut the buffer into packets of the negotiated size; the last one carries EOM
    {
        byte[] b = o.ToArray(); int p = 0, max = pkt - 8;
        while (b.Length - p > max || last)
        {
            int n = Math.Min(max, b.Length - p); bool eom = last && p + n == b.Length;
            var h = new byte[8 + n];
            h[0] = 4; h[1] = (byte)(eom ? 1 : 0); h[2] = (byte)((n + 8) >> 8); h[3] = (byte)(n + 8); h[5] = 51; h[6] = ++pid;
            Array.Copy(b, p, h, 8, n); ns.Write(h); p += n;
            if (eom) break;
        }
        o.SetLength(0); o.Write(b, p, b.Length - p);
    }

    // ---- login ----
    void Prelogin()
    {   // VERSION, ENCRYPTION (2 = not supported), INSTOPT, MARS (off), terminator
        o.Write([0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF, 16, 0, 0x0F, 0xA0, 0, 0, 2, 0, 0]);
        Send(true);
    }

    bool Login(byte[] d)
    {
        var r = new Rd(d);
        r.Pos = 4; uint version = (uint)r.Int(4); pkt = Math.Clamp((int)r.Int(4), 512, 32767);
        r.Pos = 68; int ib = r.U16(), cch = r.U16();
        string loginDb = Encoding.Unicode.GetString(d, ib, cch * 2);
        try
        {
            // The user name and password in LOGIN7 are never read. Every login is accepted and
            // connects to MariaDB with fixed credentials, whereas SQL Server checks them.
            db = new MySqlConnection(new MySqlConnectionStringBuilder
            {
                Server = "127.0.0.1", Port = 3306, UserID = "netlib", Password = "netlib", Database = loginDb,
                AllowUserVariables = true, ConvertZeroDateTime = true, GuidFormat = MySqlGuidFormat.None, CharacterSet = "utf8mb4",
            }.ConnectionString);
            db.Open();
        }
        catch (MySqlException e)
        {
            Error(4060, e.Message); Done(0xFD, 0x02, 0, 0); Send(true); return false;
        }
        EnvChange(1, () => { BVar(loginDb == "" ? "master" : loginDb); BVar("master"); });
        EnvChange(7, () => { B(5); o.Write(Collation); B(0); });
        EnvChange(4, () => { BVar(pkt.ToString()); BVar("4096"); });
        Tok(0xAD, () =>
        {
            B(1); B((int)(version >> 24)); B((int)(version >> 16)); B((int)(version >> 8)); B((int)version);
            BVar("Microsoft SQL Server"); o.Write([16, 0, 0x0F, 0xA0]);
        });
        Done(0xFD, 0, 0, 0); Send(true);
        return true;
    }

    // ---- requests ----
    void Exec(string sql) { using var c = new MySqlCommand(sql, db); c.ExecuteNonQuery(); }

    void Batch(string text)
    {
        text = NoSetOptions(text);
        long ra = text.Trim() == "" ? -1 : Run(new MySqlCommand(text, db), 0xFD);
        Done(0xFD, ra >= 0 ? 0x10 : 0, 0, Math.Max(ra, 0));
    }

    // SqlClient puts these before the text for FillSchema / AddWithKey; MariaDB has no such options
    static string NoSetOptions(string text) => Regex.Replace(text, @"\bSET\s+(NO_BROWSETABLE|FMTONLY)\s+(ON|OFF)\s*;?", "", RegexOptions.IgnoreCase);

    // runs a command and writes its result sets; returns the rows affected (-1 if none)
    long Run(MySqlCommand cmd, byte doneTok)
    {
        using (cmd)
        using (var r = cmd.ExecuteReader())
        {
            do
            {
                if (r.FieldCount == 0) continue;
                var cols = r.GetColumnSchema().Select(c => ColOf((MySqlDbColumn)c)).ToArray();
                B(0x81); U16(cols.Length);
                foreach (var c in cols)
                {
                    LE(0, 4); U16(1); TypeInfo(c); // always "nullable": Mono's client misreads non-nullable INTN columns
                    BVar(c.Name.Length > 128 ? c.Name[..128] : c.Name);
                }
                long n = 0;
                for (; r.Read(); n++)
                {
                    B(0xD1);
                    for (int i = 0; i < cols.Length; i++) Value(cols[i], r.GetValue(i));
                    if (o.Length > 4 * pkt) Send(false);
                }
                Done(doneTok, 0x11, 0xC1, n);
            } while (r.NextResult());
            return r.RecordsAffected;
        }
    }

    void Rpc(Rd r)
    {
        while (r.Pos < r.D.Length)
        {
            int nl = r.U16(); string name = nl == 0xFFFF ? null : r.Str(nl); int procId = name == null ? r.U16() : 0;
            r.U16();
            var ps = new List<Par>();
            while (r.Pos < r.D.Length && r.D[r.Pos] is not (0x80 or 0xFE or 0xFF))
            {
                string pn = r.BVar(); r.U8(); var c = ReadTypeInfo(r); // status flags: only input parameters are sent
                ps.Add(new Par(pn, ReadValue(r, c)));
            }
            bool more = r.Pos++ < r.D.Length;
            if (procId == 10 || string.Equals(name, "sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                // The second parameter, the declaration list, is skipped, so declared types are
                // not applied and values are bound by name as the client sent them.
                var cmd = new MySqlCommand(NoSetOptions(Convert.ToString(ps[0].Value)), db);
                foreach (var p in ps.Skip(2)) cmd.Parameters.AddWithValue(p.Name, p.Value);
                long ra = Run(cmd, 0xFF);
                if (ra >= 0) Done(0xFF, 0x11, 0, ra);
                B(0x79); LE(0, 4);
            }
            else if (name != null) Proc(name, ps);
            else throw new NotSupportedException("RPC procedure id " + procId);
            Done(0xFE, more ? 1 : 0, 0, 0);
        }
    }

    void Proc(string name, List<Par> ps)
    {
        var parts = name.Replace("[", "").Replace("]", "").Replace("`", "").Split('.');
        string schema = parts.Length == 3 ? parts[0] : null, proc = parts[^1];
        var defs = new List<string>();
        using (var q = new MySqlCommand("SELECT PARAMETER_NAME FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = COALESCE(@s, DATABASE()) AND SPECIFIC_NAME = @p AND ROUTINE_TYPE = 'PROCEDURE' AND ORDINAL_POSITION > 0 ORDER BY ORDINAL_POSITION", db))
        {
            q.Parameters.AddWithValue("@s", schema); q.Parameters.AddWithValue("@p", proc);
            using var qr = q.ExecuteReader();
            while (qr.Read()) defs.Add(qr.GetString(0));
        }
        var cmd = new MySqlCommand { Connection = db }; var args = new List<string>();
        for (int i = 0; i < defs.Count; i++)
        {
            // A parameter the caller did not send becomes NULL, where SQL Server would use the
            // procedure's default or raise an error.
            var p = ps.FirstOrDefault(x => x.Name.TrimStart('@').Equals(defs[i], StringComparison.OrdinalIgnoreCase))
                ?? (i < ps.Count && ps[i].Name == "" ? ps[i] : null);
            if (p == null) { args.Add("NULL"); continue; }
            cmd.Parameters.AddWithValue("@p" + i, p.Value); args.Add("@p" + i);
        }
        cmd.CommandText = $"CALL {(schema == null ? "" : $"`{schema}`.")}`{proc}`({string.Join(", ", args)})";
        long ra = Run(cmd, 0xFF);
        if (ra >= 0) Done(0xFF, 0x11, 0, ra);
        // RETURNSTATUS is always 0 and no RETURNVALUE tokens follow, so output parameters and a
        // procedure's return value never reach the client.
        B(0x79); LE(0, 4);
    }

    void TranRequest(Rd r)
    {
        int type = r.U16();
        if (type == 5) Begin();
        else if (type is 7 or 8)
        {
            r.Bytes(r.U8()); bool again = r.Pos < r.D.Length && (r.U8() & 1) != 0;
            Exec(type == 7 ? "COMMIT" : "ROLLBACK");
            EnvChange(type == 7 ? 9 : 10, () => { B(0); B(8); LE(tran, 8); });
            if (again) Begin();
        }
        else throw new NotSupportedException("transaction request " + type);
        Done(0xFD, 0, 0, 0);
    }

    void Begin()
    {
        Exec("START TRANSACTION");
        tran++;
        EnvChange(8, () => { B(8); LE(tran, 8); B(0); });
    }

    // ---- types ----
    static Col ColOf(MySqlDbColumn c)
    {
        var k = new Col { Name = c.ColumnName };
        int size = c.ColumnSize ?? 0; byte scale = (byte)Math.Min(c.NumericScale ?? 0, 7);
        (k.T, k.Len) = c.ProviderType switch
        {
            T.Bool => (BITN, 1),
            T.Bit => size == 1 ? (BITN, 1) : (INTN, 8),
            T.Byte or T.UByte => (INTN, 1),
            T.Int16 => (INTN, 2),
            T.UInt16 or T.Int24 or T.UInt24 or T.Int32 or T.Year => (INTN, 4),
            T.UInt32 or T.Int64 => (INTN, 8),
            T.Decimal or T.NewDecimal or T.UInt64 => (DECN, 17),
            T.Float => (FLTN, 4),
            T.Double => (FLTN, 8),
            T.DateTime or T.Timestamp => scale > 0 ? (DT2N, 0) : (DTN, 8),
            T.Date or T.Newdate => (DATEN, 0),
            T.Time => (TIMEN, 0),
            T.Blob or T.TinyBlob or T.MediumBlob or T.LongBlob or T.Binary or T.VarBinary or T.Geometry => (VB, size is > 0 and <= 8000 ? size : 0xFFFF),
            _ => (NVC, size is > 0 and <= 4000 ? size * 2 : 0xFFFF),
        };
        if (k.T == DECN) { k.P = (byte)Math.Clamp(c.ProviderType == T.UInt64 ? 20 : c.NumericPrecision ?? 18, 1, 38); k.S = (byte)Math.Min(c.NumericScale ?? 0, k.P); }
        else k.S = scale;
        return k;
    }

    void TypeInfo(Col c)
    {
        B(c.T);
        switch (c.T)
        {
            case INTN or BITN or FLTN or DTN: B(c.Len); break;
            case DECN or NUMN: B(c.Len); B(c.P); B(c.S); break;
            case TIMEN or DT2N: B(c.S); break;
            case NVC or NCHAR or VC or CHAR: U16(c.Len); o.Write(Collation); break;
            case VB or BIN: U16(c.Len); break;
        }
    }

    static Col ReadTypeInfo(Rd r)
    {
        var c = new Col { T = r.U8() };
        switch (c.T)
        {
            case INTN or BITN or FLTN or DTN: c.Len = r.U8(); break;
            case DECN or NUMN: c.Len = r.U8(); c.P = r.U8(); c.S = r.U8(); break;
            case DATEN: break;
            case TIMEN or DT2N or DTON: c.S = r.U8(); break;
            case NVC or NCHAR or VC or CHAR: c.Len = r.U16(); r.Pos += 5; break;
            case VB or BIN: c.Len = r.U16(); break;
            case TEXT or NTEXT: c.Len = (int)r.Int(4); r.Pos += 5; break;
            case IMAGE: c.Len = (int)r.Int(4); break;
            default: throw new NotSupportedException($"parameter type 0x{c.T:X2}");
        }
        return c;
    }

    static object ReadValue(Rd r, Col c)
    {
        byte[] b;
        if (c.T is TEXT or NTEXT or IMAGE) { int n = (int)r.Int(4); b = n < 0 ? null : r.Bytes(n); }
        else if (c.T is NVC or NCHAR or VC or CHAR or VB or BIN)
        {
            if (c.Len != 0xFFFF) { int n = r.U16(); b = n == 0xFFFF ? null : r.Bytes(n); }
            else if (r.Int(8) == -1) b = null;
            else { var m = new MemoryStream(); for (int n; (n = (int)r.Int(4)) > 0;) m.Write(r.Bytes(n)); b = m.ToArray(); }
        }
        else
        {
            int n = r.U8(); if (n == 0) return DBNull.Value;
            int start = r.Pos;
            object v = c.T switch
            {
                INTN => n == 1 ? (byte)r.Int(1) : n == 2 ? (short)r.Int(2) : n == 4 ? (int)r.Int(4) : r.Int(8),
                BITN => r.U8() != 0,
                FLTN => n == 4 ? BitConverter.ToSingle(r.Bytes(4)) : BitConverter.ToDouble(r.Bytes(8)),
                DTN => n == 4 ? Y1900.AddDays(r.Int(2)).AddMinutes(r.Int(2)) : Y1900.AddDays((int)r.Int(4)).AddMilliseconds(Math.Round(r.Int(4) * 10 / 3.0)),
                DECN or NUMN => Dec(r.Bytes(n), c.S),
                DATEN => new DateTime(r.Int(3) * TimeSpan.TicksPerDay),
                TIMEN => new TimeSpan(r.Int(n) * Pow10(7 - c.S)),
                _ => new DateTime(r.Int(n - (c.T == DTON ? 5 : 3)) * Pow10(7 - c.S) + r.Int(3) * TimeSpan.TicksPerDay), // DT2N, DTON (UTC)
            };
            r.Pos = start + n;
            return v;
        }
        if (b == null) return DBNull.Value;
        return c.T is VB or BIN or IMAGE ? b : (c.T is NVC or NCHAR or NTEXT ? Encoding.Unicode : Ansi).GetString(b);
    }

    static long Pow10(int n) => (long)Math.Pow(10, n);
    static decimal Dec(byte[] d, byte scale)
    {
        var m = new byte[13]; Array.Copy(d, 1, m, 0, Math.Min(12, d.Length - 1));
        return new decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), d[0] == 0, Math.Min(scale, (byte)28));
    }
    static DateTime Dt(object v) => v is DateTime t ? t : DateTime.Parse(Convert.ToString(v, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
    static int TimeLen(int s) => s <= 2 ? 3 : s <= 4 ? 4 : 5;

    void Value(Col c, object v)
    {
        bool nul = v == null || v is DBNull;
        if (c.T is NVC or NCHAR or VC or CHAR or VB or BIN)
        {
            byte[] b = nul ? null : c.T is VB or BIN ? v as byte[] ?? Encoding.UTF8.GetBytes(v.ToString())
                : (c.T is NVC or NCHAR ? Encoding.Unicode : Ansi).GetBytes(v is byte[] raw ? Encoding.UTF8.GetString(raw) : Convert.ToString(v, CultureInfo.InvariantCulture));
            if (c.Len != 0xFFFF) { U16(b == null ? 0xFFFF : b.Length); if (b != null) o.Write(b); }
            else if (b == null) LE(-1, 8);
            else { LE(b.Length, 8); if (b.Length > 0) { LE(b.Length, 4); o.Write(b); } LE(0, 4); }
            return;
        }
        if (nul) { B(0); return; }
        switch (c.T)
        {
            case INTN: B(c.Len); LE(Convert.ToInt64(v), c.Len); break;
            case BITN: B(1); B(Convert.ToBoolean(v) ? 1 : 0); break;
            case FLTN: B(c.Len); o.Write(c.Len == 4 ? BitConverter.GetBytes(Convert.ToSingle(v)) : BitConverter.GetBytes(Convert.ToDouble(v))); break;
            case DECN or NUMN:
                var bits = decimal.GetBits(Math.Round(Convert.ToDecimal(v), Math.Min((int)c.S, 28)));
                var mag = (new BigInteger((uint)bits[2]) << 64 | new BigInteger((uint)bits[1]) << 32 | (uint)bits[0]) * BigInteger.Pow(10, c.S - (bits[3] >> 16 & 0xFF));
                var mb = mag.ToByteArray(true); B(c.Len); B(bits[3] < 0 ? 0 : 1); o.Write(mb); LE(0, c.Len - 1 - mb.Length); break;
            case DTN:
                var t = Dt(v); int days = (t.Date - Y1900).Days; long ticks = (long)Math.Round(t.TimeOfDay.Ticks * 3 / 100000.0);
                if (ticks >= 25920000) { days++; ticks = 0; }
                B(8); LE(days, 4); LE(ticks, 4); break;
            case DATEN: B(3); LE(Dt(v).Ticks / TimeSpan.TicksPerDay, 3); break;
            case TIMEN: B(TimeLen(c.S)); LE(((TimeSpan)v).Ticks / Pow10(7 - c.S), TimeLen(c.S)); break;
            case DT2N: var x = Dt(v); B(TimeLen(c.S) + 3); LE(x.TimeOfDay.Ticks / Pow10(7 - c.S), TimeLen(c.S)); LE(x.Ticks / TimeSpan.TicksPerDay, 3); break;
        }
    }
}
