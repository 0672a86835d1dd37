// Stand-in for SQL Server: the TDS 7.4 side (packets, MARS/SMP framing, PRELOGIN, LOGIN7, SQL batch,
// RPC sp_executesql, transaction-manager requests, attention, response tokens). The SQL work is
// done by SqlSession (SQLite).
using System.Buffers.Binary;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>Builds a response: a stream of TDS tokens, later cut into packets.</summary>
sealed class TdsWriter
{
    public readonly MemoryStream Ms = new();
    public readonly List<string> Errors = new();
    int lastDone = -1;
    public const ushort DoneMore = 0x1, DoneError = 0x2, DoneCount = 0x10, DoneAttn = 0x20;

    public void B(int v) => Ms.WriteByte((byte)v);
    public void U16(int v) { Span<byte> b = stackalloc byte[2]; BinaryPrimitives.WriteUInt16LittleEndian(b, (ushort)v); Ms.Write(b); }
    public void I32(int v) { Span<byte> b = stackalloc byte[4]; BinaryPrimitives.WriteInt32LittleEndian(b, v); Ms.Write(b); }
    public void I64(long v) { Span<byte> b = stackalloc byte[8]; BinaryPrimitives.WriteInt64LittleEndian(b, v); Ms.Write(b); }
    public void Bytes(byte[] b) => Ms.Write(b);
    public void UStr(string s) => Bytes(Encoding.Unicode.GetBytes(s));
    public void BVarChar(string s) { B(s.Length); UStr(s); }
    public void UsVarChar(string s) { U16(s.Length); UStr(s); }

    public void Done(int token, int status, int curCmd, long rows)
    {
        B(token);
        lastDone = (int)Ms.Position;
        U16(status | DoneMore); U16(curCmd); I64(rows);
    }

    /// <summary>The last DONE of a response carries no MORE bit.</summary>
    public void Finish()
    {
        if (lastDone < 0) { Done(0xFD, 0, 0, 0); }
        var buf = Ms.GetBuffer();
        buf[lastDone] &= unchecked((byte)~DoneMore);
    }

    public void EnvChange(int type, string newValue, string oldValue)
    {
        var body = new TdsWriter();
        body.B(type); body.BVarChar(newValue); body.BVarChar(oldValue);
        B(0xE3); U16((int)body.Ms.Length); Bytes(body.Ms.ToArray());
    }

    public void EnvChangeBytes(int type, byte[] newValue, byte[] oldValue)
    {
        B(0xE3); U16(1 + 1 + newValue.Length + 1 + oldValue.Length);
        B(type); B(newValue.Length); Bytes(newValue); B(oldValue.Length); Bytes(oldValue);
    }

    /// <summary>ERROR (0xAA) or INFO (0xAB) token.</summary>
    public void Message(int token, int number, int state, int cls, string text, int line = 1)
    {
        if (text.Length > 4000) text = text.Substring(0, 4000);
        if (token == 0xAA) Errors.Add(text);
        var body = new TdsWriter();
        body.I32(number); body.B(state); body.B(cls); body.UsVarChar(text);
        // The procedure name is always sent empty and the line defaults to 1, while SQL Server
        // names the procedure an error was raised in.
        body.BVarChar(Server.Name); body.BVarChar(""); body.I32(line);
        B(token); U16((int)body.Ms.Length); Bytes(body.Ms.ToArray());
    }
}

/// <summary>Reads a request payload.</summary>
sealed class TdsReader
{
    readonly byte[] d; public int Pos;
    public TdsReader(byte[] data, int pos = 0) { d = data; Pos = pos; }
    public bool End => Pos >= d.Length;
    public int Left => d.Length - Pos;
    public byte B() => d[Pos++];
    public ushort U16() { var v = BinaryPrimitives.ReadUInt16LittleEndian(d.AsSpan(Pos)); Pos += 2; return v; }
    public int I32() { var v = BinaryPrimitives.ReadInt32LittleEndian(d.AsSpan(Pos)); Pos += 4; return v; }
    public uint U32() { var v = BinaryPrimitives.ReadUInt32LittleEndian(d.AsSpan(Pos)); Pos += 4; return v; }
    public long I64() { var v = BinaryPrimitives.ReadInt64LittleEndian(d.AsSpan(Pos)); Pos += 8; return v; }
    public byte[] Bytes(int n) { var r = d.AsSpan(Pos, n).ToArray(); Pos += n; return r; }
    public string UStr(int chars) { var s = Encoding.Unicode.GetString(d, Pos, chars * 2); Pos += chars * 2; return s; }
    public string BVarChar() => UStr(B());
    public string UsVarChar() => UStr(U16());

    /// <summary>Skips ALL_HEADERS (TDS 7.2+) at the start of a batch, RPC or TM request.</summary>
    public void SkipAllHeaders()
    {
        if (Left < 4) return;
        int total = BinaryPrimitives.ReadInt32LittleEndian(d.AsSpan(Pos));
        if (total >= 4 && total <= Left) Pos += total;
    }

    /// <summary>A PLP value (nvarchar(max) etc.): null when the PLP null marker is sent.</summary>
    public byte[] Plp()
    {
        ulong total = (ulong)I64();
        if (total == 0xFFFFFFFFFFFFFFFF) return null;
        var ms = new MemoryStream();
        while (true)
        {
            int len = I32();
            if (len == 0) break;
            ms.Write(d, Pos, len); Pos += len;
        }
        return ms.ToArray();
    }
}

/// <summary>One client connection: packet framing (plain or MARS/SMP) and request dispatch.</summary>
sealed class TdsConnection
{
    sealed class Mux { public int Sid = -1; public uint SeqOut; public uint LastIn; public MemoryStream Buf = new(); public int Type = -1; public bool Reset; }

    readonly NetworkStream net;
    readonly SqlSession sql;
    readonly Dictionary<int, Mux> muxes = new();
    readonly Mux plain = new();
    int packetSize = 4096;
    string loginDatabase;
    byte packetId;

    public TdsConnection(TcpClient client, string dataDir)
    {
        client.NoDelay = true;
        net = client.GetStream();
        sql = new SqlSession(dataDir);
    }

    sealed record Request(Mux Mux, int Type, byte[] Msg, bool Reset);
    readonly System.Collections.Concurrent.BlockingCollection<Request> requests = new();
    volatile Mux busy;

    /// <summary>Reads packets; complete requests are run one after another on a second thread, so an
    /// attention (cancel) can interrupt the statement running for its session.</summary>
    public void Run()
    {
        var worker = new Thread(() =>
        {
            try
            {
                foreach (var r in requests.GetConsumingEnumerable())
                {
                    busy = r.Mux;
                    try { Process(r); }
                    finally { busy = null; }
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
            finally { sql.Dispose(); net.Dispose(); }
        }) { IsBackground = true };
        worker.Start();
        try
        {
            while (true)
            {
                int first = net.ReadByte();
                if (first < 0) break;
                if (first == 0x53)
                {
                    var h = ReadExact(15);
                    int flags = h[0];
                    int sid = BinaryPrimitives.ReadUInt16LittleEndian(h.AsSpan(1));
                    int len = BinaryPrimitives.ReadInt32LittleEndian(h.AsSpan(3));
                    uint seq = BinaryPrimitives.ReadUInt32LittleEndian(h.AsSpan(7));
                    var payload = ReadExact(len - 16);
                    if (flags == 0x01) { muxes[sid] = new Mux { Sid = sid, LastIn = seq }; continue; }
                    if (flags == 0x04) { muxes.Remove(sid); continue; }
                    if (flags != 0x08) continue;
                    if (!muxes.TryGetValue(sid, out var m)) muxes[sid] = m = new Mux { Sid = sid };
                    m.LastIn = seq;
                    OnPacket(m, payload);
                }
                else
                {
                    var h = ReadExact(7);
                    int len = BinaryPrimitives.ReadUInt16BigEndian(h.AsSpan(1));
                    var rest = ReadExact(len - 8);
                    var pkt = new byte[len];
                    pkt[0] = (byte)first; h.CopyTo(pkt, 1); rest.CopyTo(pkt, 8);
                    OnPacket(plain, pkt);
                }
            }
        }
        catch (IOException) { }
        catch (ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { requests.CompleteAdding(); }
    }

    byte[] ReadExact(int n)
    {
        var b = new byte[n];
        int got = 0;
        while (got < n)
        {
            int r = net.Read(b, got, n - got);
            if (r <= 0) throw new IOException("closed");
            got += r;
        }
        return b;
    }

    void OnPacket(Mux m, byte[] pkt)
    {
        int type = pkt[0], status = pkt[1];
        if (m.Type < 0) { m.Type = type; m.Reset = (status & 0x18) != 0; }
        m.Buf.Write(pkt, 8, pkt.Length - 8);
        if ((status & 1) == 0)
        {
            if (m.Sid >= 0) lock (net) SendSmp(m, 0x02, Array.Empty<byte>());
            return;
        }
        var req = new Request(m, m.Type, m.Buf.ToArray(), m.Reset);
        m.Buf.SetLength(0); m.Type = -1;
        if (req.Type == 0x06 && busy == m) sql.Interrupt();
        requests.Add(req);
    }

    void Process(Request req)
    {
        var (m, msgType, msg, reset) = req;
        var w = new TdsWriter();
        if (msgType == 0x06) sql.Cancelled = false;
        if (reset && loginDatabase != null)
        {
            string old = sql.Database;
            if (sql.Reset(loginDatabase)) w.EnvChange(1, sql.Database, old);
            w.EnvChangeBytes(18, Array.Empty<byte>(), Array.Empty<byte>());
        }
        switch (msgType)
        {
            case 0x12: PreLogin(msg, w); Send(m, w.Ms.ToArray()); return;
            case 0x10: Login(msg, w); break;
            case 0x01: sql.Batch(ReadBatch(msg), w); break;
            case 0x03: Rpc(msg, w); break;
            case 0x0E: TransactionRequest(msg, w); break;
            case 0x06: w.Done(0xFD, TdsWriter.DoneAttn, 0, 0); break;
            default: w.Message(0xAA, 40000, 1, 16, "Unsupported request type " + msgType); break;
        }
        w.Finish();
        Send(m, w.Ms.ToArray());
    }

    static string ReadBatch(byte[] msg)
    {
        var r = new TdsReader(msg);
        r.SkipAllHeaders();
        return r.UStr(r.Left / 2);
    }

    void PreLogin(byte[] msg, TdsWriter w)
    {
        bool mars = false;
        // Of the client's PRELOGIN options only MARS is read. The ENCRYPTION reply is the same
        // whatever the client asks, so a client that demands encryption cannot connect here,
        // whereas SQL Server can negotiate TLS.
        for (int i = 0; i < msg.Length && msg[i] != 0xFF; i += 5)
        {
            int off = BinaryPrimitives.ReadUInt16BigEndian(msg.AsSpan(i + 1));
            int len = BinaryPrimitives.ReadUInt16BigEndian(msg.AsSpan(i + 3));
            if (msg[i] == 4 && len > 0) mars = msg[off] != 0;
        }
        // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
        var opts = new (int id, byte[] data)[] {
            (0, new byte[] { 16, 0, 0x03, 0xE8, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }),
            (3, Array.Empty<byte>()), (4, new byte[] { (byte)(mars ? 1 : 0) }) };
        int offset = opts.Length * 5 + 1;
        foreach (var (id, data) in opts)
        {
            w.B(id); w.B(offset >> 8); w.B(offset); w.B(data.Length >> 8); w.B(data.Length);
            offset += data.Length;
        }
        w.B(0xFF);
        foreach (var (_, data) in opts) w.Bytes(data);
    }

    void Login(byte[] msg, TdsWriter w)
    {
        var r = new TdsReader(msg);
        int requested = BinaryPrimitives.ReadInt32LittleEndian(msg.AsSpan(8));
        string Field(int at)
        {
            int off = BinaryPrimitives.ReadUInt16LittleEndian(msg.AsSpan(at));
            int len = BinaryPrimitives.ReadUInt16LittleEndian(msg.AsSpan(at + 2));
            return len == 0 ? "" : Encoding.Unicode.GetString(msg, off, len * 2);
        }
        string user = Field(40);
        string database = Field(68);
        if (database == "") database = "master";
        // Only a user name and password found in Server.Logins are accepted. There is no path for
        // integrated Windows (SSPI) authentication, which SQL Server also supports.
        if (!Server.Logins.TryGetValue(user, out var password) || password != Password(msg))
        {
            w.Message(0xAA, 18456, 1, 14, $"Login failed for user '{user}'.");
            w.Done(0xFD, TdsWriter.DoneError, 0, 0);
            return;
        }
        if (!sql.OpenDatabase(database))
        {
            w.Message(0xAA, 4060, 1, 11, $"Cannot open database \"{database}\" requested by the login. The login failed.");
            w.Message(0xAA, 18456, 1, 14, $"Login failed for user '{user}'.");
            w.Done(0xFD, TdsWriter.DoneError, 0, 0);
            return;
        }
        loginDatabase = sql.Database;
        w.EnvChange(1, sql.Database, "master");
        w.Message(0xAB, 5701, 2, 0, $"Changed database context to '{sql.Database}'.");
        w.EnvChangeBytes(7, new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }, Array.Empty<byte>());
        w.EnvChange(2, "us_english", "");
        // LOGINACK: interface, TDS 7.4, program name, version 16.0.1000
        var ack = new TdsWriter();
        ack.B(1); ack.B(0x74); ack.B(0); ack.B(0); ack.B(4);
        ack.BVarChar("Microsoft SQL Server"); ack.B(16); ack.B(0); ack.B(0x03); ack.B(0xE8);
        w.B(0xAD); w.U16((int)ack.Ms.Length); w.Bytes(ack.Ms.ToArray());
        if (requested >= 512 && requested <= 32767) packetSize = requested;
        w.EnvChange(4, packetSize.ToString(), "4096");
        w.Done(0xFD, 0, 0, 0);
    }

    /// <summary>LOGIN7's password: UTF-16, each byte sent with its nibbles swapped and XORed with 0xA5.</summary>
    static string Password(byte[] msg)
    {
        int off = BinaryPrimitives.ReadUInt16LittleEndian(msg.AsSpan(44));
        int len = BinaryPrimitives.ReadUInt16LittleEndian(msg.AsSpan(46)) * 2;
        var b = new byte[len];
        for (int i = 0; i < len; i++)
        {
            int x = msg[off + i] ^ 0xA5;
            b[i] = (byte)((x << 4 | x >> 4) & 0xFF);
        }
        return Encoding.Unicode.GetString(b);
    }

    void Rpc(byte[] msg, TdsWriter w)
    {
        var r = new TdsReader(msg);
        r.SkipAllHeaders();
        while (!r.End)
        {
            int nameLen = r.U16();
            string proc;
            // Only procedure id 10 gets its name. SQL Server also defines other ids, such as 11 to
            // 13 for sp_prepare, sp_execute and sp_prepexec, which here become "#" plus the
            // number.
            if (nameLen == 0xFFFF) { int id = r.U16(); proc = id == 10 ? "sp_executesql" : "#" + id; }
            else proc = r.UStr(nameLen);
            r.U16(); // option flags
            var pars = new List<(string name, object value)>();
            var outputs = new List<(int ordinal, string name, ST type, int scale)>();
            while (!r.End)
            {
                byte peek = msg[r.Pos];
                if (peek == 0x80 || peek == 0xFF) { r.B(); break; }
                string name = r.BVarChar();
                int status = r.B();
                pars.Add((name, TdsTypes.ReadParamValue(r, out var st, out int scale)));
                if ((status & 1) != 0) outputs.Add((pars.Count - 1, name, st, scale));
            }
            Dictionary<string, object> vars = null;
            if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) && pars.Count > 0)
            {
                var values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                for (int i = 2; i < pars.Count; i++) values[pars[i].name.TrimStart('@')] = pars[i].value;
                vars = sql.Execute(Convert.ToString(pars[0].value), values, w, true);
            }
            else
            {
                sql.ExecProc(proc, pars, w);
            }
            // RETURNSTATUS is always 0 here, whatever the call did; SQL Server sends the
            // procedure's own return value.
            w.B(0x79); w.I32(0);
            foreach (var (ordinal, name, type, scale) in outputs)
            {
                object v = vars != null && vars.TryGetValue(name.TrimStart('@'), out var x) ? x : pars[ordinal].value;
                try { TdsTypes.WriteReturnValue(w, ordinal, name, type, scale, v); }
                catch (Exception) { TdsTypes.WriteReturnValue(w, ordinal, name, type, scale, DBNull.Value); }
            }
            w.Done(0xFE, 0, 0xE0, 0);
        }
    }

    void TransactionRequest(byte[] msg, TdsWriter w)
    {
        var r = new TdsReader(msg);
        r.SkipAllHeaders();
        int type = r.U16();
        try
        {
            switch (type)
            {
                // The isolation level and transaction name that follow the request type are not
                // read here, while SQL Server applies them when it begins the transaction.
                case 5: sql.BeginTran(w); break;
                case 7: sql.CommitTran(w); break;
                // the savepoint name's length is given in bytes here
                case 8: { string name = r.End ? "" : r.UStr(r.B() / 2); sql.RollbackTran(w, name == "" || !sql.IsSavepoint(name) ? null : name); break; }
                case 9: sql.SaveTran(r.UStr(r.B() / 2)); break;
                default: w.Message(0xAA, 40000, 1, 16, "Distributed transactions are not supported."); break;
            }
        }
        catch (Exception e) { w.Message(0xAA, 3902, 1, 16, e.Message); }
        w.Done(0xFD, 0, 0, 0);
    }

    void Send(Mux m, byte[] data)
    {
        lock (net) SendPackets(m, data);
    }

    void SendPackets(Mux m, byte[] data)
    {
        int max = packetSize - 8;
        int pos = 0;
        do
        {
            int n = Math.Min(max, data.Length - pos);
            var pkt = new byte[n + 8];
            pkt[0] = 4;
            pkt[1] = (byte)(pos + n >= data.Length ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(pkt.AsSpan(2), (ushort)(n + 8));
            BinaryPrimitives.WriteUInt16BigEndian(pkt.AsSpan(4), 51);
            pkt[6] = ++packetId;
            Array.Copy(data, pos, pkt, 8, n);
            if (m.Sid >= 0) SendSmp(m, 0x08, pkt); else net.Write(pkt);
            pos += n;
        } while (pos < data.Length);
        net.Flush();
    }

    void SendSmp(Mux m, int flags, byte[] payload)
    {
        var h = new byte[16 + payload.Length];
        h[0] = 0x53; h[1] = (byte)flags;
        BinaryPrimitives.WriteUInt16LittleEndian(h.AsSpan(2), (ushort)m.Sid);
        BinaryPrimitives.WriteInt32LittleEndian(h.AsSpan(4), h.Length);
        BinaryPrimitives.WriteUInt32LittleEndian(h.AsSpan(8), flags == 0x08 ? ++m.SeqOut : m.SeqOut);
        BinaryPrimitives.WriteUInt32LittleEndian(h.AsSpan(12), m.LastIn + 16);
        payload.CopyTo(h, 16);
        net.Write(h);
    }
}
