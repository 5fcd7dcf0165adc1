// Part of the SQL Server stand-in: one client connection. Reads TDS messages (PRELOGIN, LOGIN7,
// SQL batch, RPC, transaction manager, attention) and answers with the tokens the client reads.
using System.Globalization;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStub;

public sealed class TdsSession
{
    private const byte PktBatch = 0x01, PktRpc = 0x03, PktReply = 0x04, PktAttention = 0x06,
        PktTransaction = 0x0E, PktLogin7 = 0x10, PktPrelogin = 0x12;
    private const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
    // Latin1_General_CI_AS: LCID 0x0409 with its compare flags, sort id 52
    private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    private static readonly DateTime SqlEpoch = new DateTime(1900, 1, 1);

    private readonly TcpClient client;
    private readonly NetworkStream net;
    private readonly SqliteConnection db;
    private int packetSize = 4096;
    private long transactionId;
    private bool inTransaction;

    public TdsSession(TcpClient client, string connectionString)
    {
        this.client = client;
        net = client.GetStream();
        db = new SqliteConnection(connectionString);
    }

    public void Run()
    {
        try
        {
            db.Open();
            while (true)
            {
                var (type, msg) = ReadMessage();
                if (msg == null) break;
                switch (type)
                {
                    case PktPrelogin: Prelogin(); break;
                    case PktLogin7: Login(); break;
                    case PktBatch: Batch(msg); break;
                    case PktRpc: Rpc(msg); break;
                    case PktTransaction: Transaction(msg); break;
                    // Only acknowledges the attention. Each request here has already run to its
                    // end before the next message is read, while SQL Server cancels the batch that
                    // is running.
                    case PktAttention: Send(Done(DoneAttn, 0)); break;
                    default: throw new InvalidDataException("packet type " + type);
                }
            }
        }
        catch (Exception e) when (e is IOException || e is SocketException || e is EndOfStreamException) { }
        catch (Exception e) { Console.Error.WriteLine("session failed: " + e); }
        finally
        {
            db.Dispose();
            client.Dispose();
        }
    }

    // ---- messages -------------------------------------------------------------------------

    private (byte, byte[]) ReadMessage()
    {
        var body = new MemoryStream();
        byte type = 0;
        var header = new byte[8];
        while (true)
        {
            if (!ReadExactly(header)) return (0, null);
            type = header[0];
            // a pooled connection taken again is reset: what its last user left open is rolled back
            if ((header[1] & 0x08) != 0 && inTransaction) { Program.Exec(db, "ROLLBACK"); inTransaction = false; }
            int len = (header[2] << 8) | header[3];
            var data = new byte[len - 8];
            if (!ReadExactly(data)) return (0, null);
            body.Write(data);
            if ((header[1] & 0x01) != 0) return (type, body.ToArray());
        }
    }

    private bool ReadExactly(byte[] buf)
    {
        int got = 0;
        while (got < buf.Length)
        {
            int n = net.Read(buf, got, buf.Length - got);
            if (n == 0) return false;
            got += n;
        }
        return true;
    }

    private void Send(byte[] payload)
    {
        int max = packetSize - 8, pos = 0;
        byte id = 1;
        do
        {
            int n = Math.Min(max, payload.Length - pos);
            bool last = pos + n >= payload.Length;
            var pkt = new byte[n + 8];
            pkt[0] = PktReply;
            pkt[1] = (byte)(last ? 0x01 : 0x00);
            pkt[2] = (byte)((n + 8) >> 8);
            pkt[3] = (byte)(n + 8);
            pkt[5] = 0x33;
            pkt[6] = id++;
            Array.Copy(payload, pos, pkt, 8, n);
            net.Write(pkt);
            pos += n;
        } while (pos < payload.Length);
    }

    // ---- login ----------------------------------------------------------------------------

    private void Prelogin()
    {
        // VERSION (6 bytes), ENCRYPTION = not supported, MARS off
        var w = new BinaryWriter(new MemoryStream());
        w.Write((byte)0x00); w.Write(BE(16)); w.Write(BE(6));
        w.Write((byte)0x01); w.Write(BE(22)); w.Write(BE(1));
        w.Write((byte)0x04); w.Write(BE(23)); w.Write(BE(1));
        w.Write((byte)0xFF);
        // The version is fixed, and encryption is always declined, while SQL Server negotiates it.
        w.Write(new byte[] { 11, 0, 0x0B, 0xB8, 0, 0 });
        w.Write((byte)0x02);
        w.Write((byte)0x00);
        Send(((MemoryStream)w.BaseStream).ToArray());
    }

    /// <summary>
    /// The LOGIN7 message is not read: no credentials are checked and the requested database and
    /// packet size are ignored. The reply always names the same database and packet size.
    /// </summary>
    private void Login()
    {
        var w = new Tokens();
        w.EnvChange(1, Unicode("DraleLia", true), Unicode("master", true));
        w.EnvChange(7, Prefixed(Collation), new byte[] { 0 });
        w.EnvChange(4, Unicode(packetSize.ToString(CultureInfo.InvariantCulture), true), Unicode("4096", true));
        var ack = new MemoryStream();
        ack.WriteByte(1);
        ack.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
        ack.Write(Unicode("Microsoft SQL Server", true));
        ack.Write(new byte[] { 11, 0, 0x0B, 0xB8 });
        w.Token(0xAD, ack.ToArray());
        w.Raw(Done(0, 0));
        Send(w.ToArray());
    }

    // ---- requests -------------------------------------------------------------------------

    private static int SkipAllHeaders(byte[] msg) =>
        msg.Length >= 4 ? BitConverter.ToInt32(msg, 0) : 0;

    private void Batch(byte[] msg)
    {
        int start = SkipAllHeaders(msg);
        string sql = Encoding.Unicode.GetString(msg, start, msg.Length - start);
        Execute(sql, new List<SqliteParameter>());
    }

    private void Rpc(byte[] msg)
    {
        var r = new Reader(msg, SkipAllHeaders(msg));
        int nameLen = r.UShort();
        string proc;
        if (nameLen == 0xFFFF) proc = r.UShort() == 10 ? "sp_executesql" : "";
        else proc = r.Chars(nameLen);
        r.UShort(); // option flags
        var values = new List<(string, object)>();
        while (!r.End && r.Peek() != 0xFF && r.Peek() != 0x80)
        {
            string name = r.Chars(r.Byte());
            r.Byte(); // status flags
            values.Add((name, r.TypedValue()));
        }

        if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var ps = new List<SqliteParameter>();
            for (int i = 2; i < values.Count; i++)
                ps.Add(new SqliteParameter(values[i].Item1, ToSqlite(values[i].Item2)));
            Execute(Convert.ToString(values[0].Item2), ps);
        }
        else
        {
            // SQLite has no procedures: a procedure stands as a view of the same name
            string name = proc.Trim('[', ']');
            if (name.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase)) name = name.Substring(4);
            Execute("SELECT * FROM [" + name.Replace("]", "]]") + "]", new List<SqliteParameter>());
        }
    }

    private static object ToSqlite(object v) => v switch
    {
        null => DBNull.Value,
        bool b => b ? 1 : 0,
        DateTime d => d.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", CultureInfo.InvariantCulture),
        decimal m => (double)m,
        _ => v,
    };

    /// <summary>
    /// Only begin, commit and rollback are handled. The isolation level and the transaction
    /// descriptor sent with them are ignored, and any other request is answered with an error.
    /// </summary>
    private void Transaction(byte[] msg)
    {
        var r = new Reader(msg, SkipAllHeaders(msg));
        int request = r.UShort();
        var w = new Tokens();
        try
        {
            byte[] id = BitConverter.GetBytes(transactionId);
            switch (request)
            {
                case 5: // begin
                    // Nested begins are not counted as in SQL Server: a second begin fails inside
                    // SQLite and is reported as an error.
                    Program.Exec(db, "BEGIN IMMEDIATE");   // takes the write lock now, waiting while another session holds it
                    inTransaction = true;
                    transactionId++;
                    w.EnvChange(8, Prefixed(BitConverter.GetBytes(transactionId)), new byte[] { 0 });
                    break;
                case 7: // commit
                    Program.Exec(db, "COMMIT");
                    inTransaction = false;
                    w.EnvChange(9, new byte[] { 0 }, Prefixed(id));
                    break;
                case 8: // rollback
                    Program.Exec(db, "ROLLBACK");
                    inTransaction = false;
                    w.EnvChange(10, new byte[] { 0 }, Prefixed(id));
                    break;
                default:
                    throw new InvalidOperationException("transaction request " + request + " is not supported");
            }
            w.Raw(Done(0, 0));
        }
        catch (Exception e)
        {
            w.Error(e.Message);
            w.Raw(Done(DoneError, 0));
        }
        Send(w.ToArray());
    }

    /// <summary>Runs each statement of the batch; one result or count per statement.</summary>
    private void Execute(string sql, List<SqliteParameter> parameters)
    {
        var w = new Tokens();
        List<string> statements = Translator.SplitStatements(sql);
        for (int s = 0; s < statements.Count; s++)
        {
            ushort more = s < statements.Count - 1 ? DoneMore : (ushort)0;
            try
            {
                using var cmd = db.CreateCommand();
                cmd.CommandText = Translator.ToSqlite(statements[s]);
                foreach (var p in parameters)
                    if (cmd.CommandText.Contains(p.ParameterName, StringComparison.OrdinalIgnoreCase))
                        cmd.Parameters.Add(new SqliteParameter(p.ParameterName, p.Value));
                using var reader = cmd.ExecuteReader();
                if (reader.FieldCount > 0)
                {
                    var rows = new List<object[]>();
                    while (reader.Read())
                    {
                        var row = new object[reader.FieldCount];
                        reader.GetValues(row);
                        rows.Add(row);
                    }
                    WriteResult(w, reader, rows);
                    w.Raw(Done((ushort)(DoneCount | more), rows.Count, true));
                }
                else
                {
                    w.Raw(Done((ushort)(DoneCount | more), Math.Max(reader.RecordsAffected, 0)));
                }
            }
            catch (Exception e)
            {
                w.Error(e.Message);
                w.Raw(Done(DoneError, 0));
                // The rest of the batch is skipped after the first failing statement, whatever
                // kind of error it was.
                break;
            }
        }
        if (statements.Count == 0) w.Raw(Done(0, 0));
        Send(w.ToArray());
    }

    // ---- results --------------------------------------------------------------------------

    private enum Kind { Int, BigInt, Bit, Float, DateTime, NVarChar, Text }

    private static Kind KindOf(string declared, List<object[]> rows, int col)
    {
        string d = (declared ?? "").ToLowerInvariant();
        if (d.StartsWith("bigint")) return Kind.BigInt;
        if (d.StartsWith("int") || d == "smallint" || d == "tinyint") return Kind.Int;
        if (d.StartsWith("bit")) return Kind.Bit;
        if (d.StartsWith("float") || d.StartsWith("real") || d.StartsWith("double") || d.StartsWith("decimal") || d.StartsWith("numeric") || d.StartsWith("money")) return Kind.Float;
        if (d.StartsWith("datetime") || d == "date" || d.StartsWith("smalldatetime")) return Kind.DateTime;
        if (d.Contains("char") && !d.Contains("max")) return Kind.NVarChar;
        if (d.Length > 0 && d != "integer" && d != "real" && d != "text" && d != "blob") return Kind.Text;
        // an expression: the kind of its first value
        foreach (var row in rows)
            switch (row[col])
            {
                case long l: return l >= int.MinValue && l <= int.MaxValue ? Kind.Int : Kind.BigInt;
                case double: return Kind.Float;
                case string: return Kind.Text;
            }
        return d == "integer" ? Kind.Int : d == "real" ? Kind.Float : Kind.Text;
    }

    private static void WriteResult(Tokens w, SqliteDataReader reader, List<object[]> rows)
    {
        int n = reader.FieldCount;
        var kinds = new Kind[n];
        var meta = new MemoryStream();
        meta.Write(BitConverter.GetBytes((ushort)n));
        for (int c = 0; c < n; c++)
        {
            string declared = null;
            try { declared = reader.GetDataTypeName(c); } catch (InvalidOperationException) { }
            Kind k = KindOf(declared, rows, c);
            if (k == Kind.Int && rows.Exists(r => r[c] is long l && (l < int.MinValue || l > int.MaxValue))) k = Kind.BigInt;
            if (k == Kind.NVarChar && rows.Exists(r => r[c] is string s && s.Length > 4000)) k = Kind.Text;
            kinds[c] = k;
            meta.Write(new byte[4]);                      // user type
            meta.Write(BitConverter.GetBytes((ushort)1)); // nullable
            switch (k)
            {
                case Kind.Int: meta.Write(new byte[] { 0x26, 4 }); break;
                case Kind.BigInt: meta.Write(new byte[] { 0x26, 8 }); break;
                case Kind.Bit: meta.Write(new byte[] { 0x68, 1 }); break;
                case Kind.Float: meta.Write(new byte[] { 0x6D, 8 }); break;
                case Kind.DateTime: meta.Write(new byte[] { 0x6F, 8 }); break;
                case Kind.NVarChar: meta.WriteByte(0xE7); meta.Write(BitConverter.GetBytes((ushort)8000)); meta.Write(Collation); break;
                default: meta.WriteByte(0xE7); meta.Write(BitConverter.GetBytes((ushort)0xFFFF)); meta.Write(Collation); break;
            }
            meta.Write(Unicode(reader.GetName(c), true));
        }
        w.Token(0x81, meta.ToArray(), false);

        foreach (var row in rows)
        {
            var data = new MemoryStream();
            for (int c = 0; c < n; c++) WriteValue(data, kinds[c], row[c]);
            w.Token(0xD1, data.ToArray(), false);
        }
    }

    private static void WriteValue(MemoryStream o, Kind k, object v)
    {
        bool isNull = v == null || v is DBNull;
        switch (k)
        {
            case Kind.Int:
            case Kind.BigInt:
                if (isNull) { o.WriteByte(0); break; }
                long l = Convert.ToInt64(v, CultureInfo.InvariantCulture);
                if (k == Kind.Int) { o.WriteByte(4); o.Write(BitConverter.GetBytes((int)l)); }
                else { o.WriteByte(8); o.Write(BitConverter.GetBytes(l)); }
                break;
            case Kind.Bit:
                if (isNull) { o.WriteByte(0); break; }
                o.WriteByte(1);
                o.WriteByte((byte)(v is string s ? (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0) : Convert.ToInt64(v) != 0 ? 1 : 0));
                break;
            case Kind.Float:
                if (isNull) { o.WriteByte(0); break; }
                o.WriteByte(8); o.Write(BitConverter.GetBytes(Convert.ToDouble(v, CultureInfo.InvariantCulture)));
                break;
            case Kind.DateTime:
                if (isNull || !TryDate(v, out DateTime dt)) { o.WriteByte(0); break; }
                o.WriteByte(8);
                TimeSpan since = dt - SqlEpoch;
                o.Write(BitConverter.GetBytes((int)Math.Floor(since.TotalDays)));
                o.Write(BitConverter.GetBytes((uint)Math.Round((dt - dt.Date).TotalMilliseconds * 0.3)));
                break;
            case Kind.NVarChar:
                if (isNull) { o.Write(BitConverter.GetBytes((ushort)0xFFFF)); break; }
                byte[] b = Encoding.Unicode.GetBytes(Text(v));
                o.Write(BitConverter.GetBytes((ushort)b.Length)); o.Write(b);
                break;
            default:
                if (isNull) { o.Write(BitConverter.GetBytes(ulong.MaxValue)); break; }
                byte[] t = Encoding.Unicode.GetBytes(Text(v));
                o.Write(BitConverter.GetBytes((ulong)t.Length));
                if (t.Length > 0) { o.Write(BitConverter.GetBytes(t.Length)); o.Write(t); }
                o.Write(BitConverter.GetBytes(0));
                break;
        }
    }

    private static string Text(object v) => v switch
    {
        byte[] bytes => Convert.ToBase64String(bytes),
        double d => d.ToString("R", CultureInfo.InvariantCulture),
        _ => Convert.ToString(v, CultureInfo.InvariantCulture),
    };

    private static bool TryDate(object v, out DateTime dt)
    {
        if (v is string s)
            return DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out dt);
        dt = default;
        return false;
    }

    // ---- token helpers --------------------------------------------------------------------

    private static byte[] Done(ushort status, long rows, bool select = false)
    {
        var b = new byte[13];
        b[0] = 0xFD;
        BitConverter.GetBytes(status).CopyTo(b, 1);
        BitConverter.GetBytes((ushort)(select ? 0xC1 : 0xC3)).CopyTo(b, 3);  // the client counts rows of non-selects only
        BitConverter.GetBytes(rows).CopyTo(b, 5);
        return b;
    }

    private static byte[] BE(ushort v) => new[] { (byte)(v >> 8), (byte)v };

    /// <summary>UCS-2 text with a length in characters (one byte, or two).</summary>
    private static byte[] Unicode(string s, bool byteLength)
    {
        byte[] b = Encoding.Unicode.GetBytes(s);
        var o = new MemoryStream();
        if (byteLength) o.WriteByte((byte)s.Length); else o.Write(BitConverter.GetBytes((ushort)s.Length));
        o.Write(b);
        return o.ToArray();
    }

    private static byte[] Prefixed(byte[] b)
    {
        var o = new byte[b.Length + 1];
        o[0] = (byte)b.Length;
        b.CopyTo(o, 1);
        return o;
    }

    private sealed class Tokens
    {
        private readonly MemoryStream o = new MemoryStream();

        public void Raw(byte[] b) => o.Write(b);

        public void Token(byte token, byte[] body, bool withLength = true)
        {
            o.WriteByte(token);
            if (withLength) o.Write(BitConverter.GetBytes((ushort)body.Length));
            o.Write(body);
        }

        public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
        {
            var b = new MemoryStream();
            b.WriteByte(type); b.Write(newValue); b.Write(oldValue);
            Token(0xE3, b.ToArray());
        }

        public void Error(string message)
        {
            var b = new MemoryStream();
            // Every error carries number 50000 and class 16, unlike SQL Server, whose numbers and
            // classes depend on the error.
            b.Write(BitConverter.GetBytes(50000));
            b.WriteByte(1);   // state
            b.WriteByte(16);  // class: an error the client raises as SqlException
            b.Write(Unicode(message, false));
            b.Write(Unicode("sqlite", true));
            b.Write(Unicode("", true));
            b.Write(BitConverter.GetBytes(1));
            Token(0xAA, b.ToArray());
        }

        public byte[] ToArray() => o.ToArray();
    }

    /// <summary>Reads the parts of a request: numbers, text and typed parameter values.</summary>
    private sealed class Reader
    {
        private readonly byte[] b;
        private int p;

        public Reader(byte[] b, int start) { this.b = b; p = start; }

        public bool End => p >= b.Length;
        public byte Peek() => b[p];
        public byte Byte() => b[p++];
        public ushort UShort() { ushort v = BitConverter.ToUInt16(b, p); p += 2; return v; }
        public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(b, p, r, 0, n); p += n; return r; }
        public string Chars(int n) { string s = Encoding.Unicode.GetString(b, p, n * 2); p += n * 2; return s; }

        /// <summary>TYPE_INFO and the value that follows it.</summary>
        public object TypedValue()
        {
            byte type = Byte();
            switch (type)
            {
                case 0x1F: return null;
                case 0x30: return (int)Byte();
                case 0x32: return Byte() != 0;
                case 0x34: return (int)BitConverter.ToInt16(Bytes(2));
                case 0x38: return BitConverter.ToInt32(Bytes(4));
                case 0x7F: return BitConverter.ToInt64(Bytes(8));
                case 0x3B: return (double)BitConverter.ToSingle(Bytes(4));
                case 0x3E: return BitConverter.ToDouble(Bytes(8));
                case 0x3D: return DateTimeValue(Bytes(8));
                case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x24: case 0x6E:
                {
                    Byte(); // max length
                    int len = Byte();
                    if (len == 0) return null;
                    byte[] v = Bytes(len);
                    return type switch
                    {
                        0x26 => len switch { 1 => (int)v[0], 2 => (int)BitConverter.ToInt16(v), 4 => BitConverter.ToInt32(v), _ => BitConverter.ToInt64(v) },
                        0x68 => v[0] != 0,
                        0x6D => len == 4 ? BitConverter.ToSingle(v) : BitConverter.ToDouble(v),
                        0x6F => DateTimeValue(v),
                        0x24 => new Guid(v).ToString(),
                        _ => len == 4 ? BitConverter.ToInt32(v) / 10000.0 : ((long)BitConverter.ToUInt32(v, 0) << 32 | BitConverter.ToUInt32(v, 4)) / 10000.0,
                    };
                }
                case 0x6A: case 0x6C:
                {
                    Byte(); Byte(); int scale = Byte();
                    int len = Byte();
                    if (len == 0) return null;
                    byte[] v = Bytes(len);
                    var mag = new System.Numerics.BigInteger(v.AsSpan(1), isUnsigned: true);
                    double d = (double)mag / Math.Pow(10, scale);
                    return v[0] == 1 ? d : -d;
                }
                case 0x28: case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = type == 0x28 ? 0 : Byte();
                    int len = Byte();
                    if (len == 0) return null;
                    byte[] v = Bytes(len);
                    int timeLen = type == 0x28 ? 0 : scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long units = 0;
                    for (int i = timeLen - 1; i >= 0; i--) units = units << 8 | v[i];
                    TimeSpan time = TimeSpan.FromTicks((long)(units * Math.Pow(10, 7 - scale)));
                    if (type == 0x29) return time.ToString();
                    int days = v[timeLen] | v[timeLen + 1] << 8 | v[timeLen + 2] << 16;
                    return new DateTime(1, 1, 1).AddDays(days).Add(time);
                }
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                {
                    int max = UShort();
                    bool text = type != 0xA5 && type != 0xAD;
                    if (text) Bytes(5);
                    byte[] v;
                    if (max == 0xFFFF)
                    {
                        ulong total = BitConverter.ToUInt64(Bytes(8));
                        if (total == ulong.MaxValue) return null;
                        var all = new MemoryStream();
                        int chunk;
                        while ((chunk = BitConverter.ToInt32(Bytes(4))) > 0) all.Write(Bytes(chunk));
                        v = all.ToArray();
                    }
                    else
                    {
                        int len = UShort();
                        if (len == 0xFFFF) return null;
                        v = Bytes(len);
                    }
                    if (!text) return v;
                    return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(v) : Encoding.Latin1.GetString(v);
                }
                case 0x23: case 0x63: case 0x22:
                {
                    BitConverter.ToInt32(Bytes(4));
                    if (type != 0x22) Bytes(5);
                    int ptr = Byte();
                    if (ptr == 0) return null;
                    Bytes(ptr + 8);
                    int len = BitConverter.ToInt32(Bytes(4));
                    byte[] v = Bytes(len);
                    return type == 0x63 ? Encoding.Unicode.GetString(v) : type == 0x23 ? Encoding.Latin1.GetString(v) : v;
                }
                default:
                    throw new NotSupportedException("parameter type 0x" + type.ToString("X2"));
            }
        }

        private static DateTime DateTimeValue(byte[] v) =>
            SqlEpoch.AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(BitConverter.ToUInt32(v, 4) / 0.3);
    }
}
