// SQL Server stand-in (not SQL Server): the TDS 7.4 side. It answers PRELOGIN without encryption,
// takes any LOGIN7, runs SQL batches, RPC requests (sp_executesql and stored procedures by name)
// and transaction-manager requests, and sends errors as ERROR tokens.
using System.Buffers.Binary;
using System.Globalization;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandin;

sealed class TdsSession
{
    // Hungarian_CI_AS: LCID 0x040E, code page 1250 for varchar.
    static readonly byte[] Collation = { 0x0E, 0x04, 0xD0, 0x00, 0x00 };
    readonly TcpClient client;
    readonly NetworkStream ns;
    readonly string dataDir;
    Session db;
    int packetSize = 4096;
    long txDescriptor, txCounter;

    public TdsSession(TcpClient client, string dataDir)
    {
        this.client = client;
        this.dataDir = dataDir;
        ns = client.GetStream();
    }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, status, data) = ReadMessage();
                if (data == null) break;
                // Both reset bits roll back the open transaction here, while SQL Server keeps the
                // transaction when only the 0x10 reset-but-skip-transaction bit is set.
                if ((status & 0x18) != 0 && db != null)
                {
                    db.Reset();
                    txDescriptor = 0;
                }
                switch (type)
                {
                    case 0x12: Prelogin(); break;
                    case 0x10: Login(data); break;
                    case 0x01: Batch(data); break;
                    case 0x03: Rpc(data); break;
                    case 0x0E: Transaction(data); break;
                    case 0x06: var w = new W(); w.Done(0xFD, 0x20, 0, 0); Send(w); break;
                    default: Fail(new SqlError($"Unsupported TDS packet type {type}.", 50000), 0xFD); break;
                }
            }
        }
        catch (IOException) { }
        catch (SocketException) { }
        finally
        {
            db?.Dispose();
            client.Close();
        }
    }

    (byte, byte, byte[]) ReadMessage()
    {
        var body = new MemoryStream();
        var header = new byte[8];
        byte status = 0;
        while (true)
        {
            if (!ReadExactly(header)) return (0, 0, null);
            status |= header[1];
            int len = BinaryPrimitives.ReadUInt16BigEndian(header.AsSpan(2));
            var part = new byte[len - 8];
            if (!ReadExactly(part)) return (0, 0, null);
            body.Write(part);
            if ((header[1] & 0x01) != 0) return (header[0], status, body.ToArray());
        }
    }

    bool ReadExactly(byte[] buf)
    {
        int got = 0;
        while (got < buf.Length)
        {
            int n = ns.Read(buf, got, buf.Length - got);
            if (n == 0) return false;
            got += n;
        }
        return true;
    }

    void Send(W w)
    {
        var data = w.ToArray();
        int max = packetSize - 8, pos = 0;
        byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - pos);
            var p = new byte[n + 8];
            p[0] = 0x04;
            p[1] = (byte)(pos + n >= data.Length ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(p.AsSpan(2), (ushort)(n + 8));
            p[5] = 51;
            p[6] = id++;
            Array.Copy(data, pos, p, 8, n);
            ns.Write(p);
            pos += n;
        } while (pos < data.Length);
    }

    void Prelogin()
    {
        // VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID, MARS, then the data.
        var w = new W();
        byte[][] values = { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, Array.Empty<byte>(), new byte[] { 0 } };
        int offset = values.Length * 5 + 1;
        for (int i = 0; i < values.Length; i++)
        {
            w.Byte((byte)i);
            w.UShortBE((ushort)offset);
            w.UShortBE((ushort)values[i].Length);
            offset += values[i].Length;
        }
        w.Byte(0xFF);
        foreach (var v in values) w.Bytes(v);
        Send(w);
    }

    void Login(byte[] p)
    {
        string Str(int at) => Encoding.Unicode.GetString(p, BinaryPrimitives.ReadUInt16LittleEndian(p.AsSpan(at)), BinaryPrimitives.ReadUInt16LittleEndian(p.AsSpan(at + 2)) * 2);
        packetSize = (int)Math.Clamp(BinaryPrimitives.ReadUInt32LittleEndian(p.AsSpan(8)), 512, 32767);
        string host = Str(36), database = Str(68);
        if (database == "") database = "master";
        var w = new W();
        try
        {
            if (!Session.Exists(dataDir, database))
                throw new SqlError($"Cannot open database \"{database}\" requested by the login. The login failed.", 4060);
        }
        catch (SqlError e)
        {
            w.Error(e.Number, 11, e.Message);
            w.Done(0xFD, 0x02, 0, 0);
            Send(w);
            return;
        }
        db = new Session(dataDir, database, host);
        w.EnvChange(1, database, "master");
        w.Byte(0xE3); w.UShort(8); w.Byte(7); w.Byte(5); w.Bytes(Collation); w.Byte(0);
        w.EnvChange(4, packetSize.ToString(), packetSize.ToString());
        var ack = new W();
        ack.Byte(1); ack.Bytes(new byte[] { 0x74, 0, 0, 0x04 }); ack.BVarchar("SQL Server stand-in"); ack.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
        w.Byte(0xAD); w.UShort((ushort)ack.Length); w.Bytes(ack.ToArray());
        w.Done(0xFD, 0, 0, 0);
        Send(w);
    }

    static int SkipHeaders(byte[] p) => (int)BinaryPrimitives.ReadUInt32LittleEndian(p);

    void Batch(byte[] p)
    {
        int at = SkipHeaders(p);
        string sql = Encoding.Unicode.GetString(p, at, p.Length - at);
        try
        {
            var w = new W();
            Results(w, db.ExecuteBatch(sql, null), 0xFD, true);
            Send(w);
        }
        catch (Exception e) { Fail(e, 0xFD); }
    }

    void Rpc(byte[] p)
    {
        var r = new Reader(p, SkipHeaders(p));
        int nameLen = r.UShort();
        // Every ProcID other than 10 becomes a name that no stored procedure can have, so
        // sp_prepare, sp_execute and the cursor procedures end in error 2812, unlike SQL Server,
        // which runs them.
        string name = nameLen == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "#unsupported") : r.Unicode(nameLen);
        r.UShort();   // option flags
        var ps = new List<RpcParam>();
        while (!r.End && r.Peek != 0x80 && r.Peek != 0xFF)
        {
            var prm = new RpcParam { Name = r.Unicode(r.Byte()) };
            prm.IsOutput = (r.Byte() & 0x01) != 0;
            r.TypedValue(prm);
            ps.Add(prm);
        }
        try
        {
            List<Outcome> outs;
            if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                // The second parameter, the declaration list, is not read, so names and types in
                // it are never checked against the values sent, unlike SQL Server.
                var vars = ps.Skip(2).ToDictionary(x => x.Name.ToLowerInvariant(), x => x.Value);
                outs = db.ExecuteBatch((string)ps[0].Value, vars);
                foreach (var x in ps.Skip(2).Where(x => x.IsOutput)) x.Value = vars[x.Name.ToLowerInvariant()];
            }
            else outs = db.ExecuteProcedure(name, ps);
            var w = new W();
            Results(w, outs, 0xFF, false);
            // RETURNSTATUS is always 0, whereas SQL Server sends the value of the procedure's
            // RETURN statement.
            w.Byte(0x79); w.UInt(0);
            for (int i = 0; i < ps.Count; i++)
            {
                if (!ps[i].IsOutput) continue;
                w.Byte(0xAC); w.UShort((ushort)i); w.BVarchar(ps[i].Name); w.Byte(1); w.UInt(0); w.UShort(1);
                char kind = KindOf(ps[i]);
                w.TypeInfo(kind);
                w.Value(kind, Convert(kind, ps[i].Value));
            }
            w.Done(0xFE, 0, 0, 0);
            Send(w);
        }
        catch (Exception e) { Fail(e, 0xFE); }
    }

    static char KindOf(RpcParam p) => p.Type switch
    {
        0x26 or 0x38 => p.MaxLength == 8 ? 'l' : 'i',
        0x7F => 'l',
        0x68 or 0x32 => 'b',
        0x6D or 0x6E or 0x3E or 0x3B or 0x6A or 0x6C => 'f',
        _ => p.Value switch { long or int => 'l', double => 'f', _ => 's' },
    };

    static object Convert(char kind, object v) => v == null ? null : kind switch
    {
        'i' => System.Convert.ToInt32(v, CultureInfo.InvariantCulture),
        'l' => System.Convert.ToInt64(v, CultureInfo.InvariantCulture),
        'b' => System.Convert.ToInt64(v, CultureInfo.InvariantCulture),
        'f' => System.Convert.ToDouble(v, CultureInfo.InvariantCulture),
        _ => System.Convert.ToString(v, CultureInfo.InvariantCulture),
    };

    /// <summary>Writes each outcome; doneToken is DONE for a batch and DONEINPROC inside an RPC.</summary>
    void Results(W w, List<Outcome> outs, byte doneToken, bool finalDone)
    {
        for (int i = 0; i < outs.Count; i++)
        {
            var o = outs[i];
            ushort more = (ushort)(finalDone && i == outs.Count - 1 ? 0 : 1);
            if (o.NewDatabase != null)
            {
                w.EnvChange(1, o.NewDatabase, o.OldDatabase);
                w.Done(doneToken, more, 0, 0);
            }
            else if (o.Set != null)
            {
                var cols = o.Set.Columns;
                for (int c = 0; c < cols.Count; c++)
                    if (cols[c].Kind == 's' && o.Set.Rows.Any(r => r[c] != null && System.Convert.ToString(r[c], CultureInfo.InvariantCulture).Length > 4000))
                        cols[c] = (cols[c].Name, 'S');
                w.Byte(0x81); w.UShort((ushort)cols.Count);
                foreach (var (name, kind) in cols) { w.UInt(0); w.UShort(1); w.TypeInfo(kind); w.BVarchar(name); }
                foreach (var row in o.Set.Rows)
                {
                    w.Byte(0xD1);
                    for (int c = 0; c < cols.Count; c++) w.Value(cols[c].Kind, Convert(cols[c].Kind, row[c]));
                }
                w.Done(doneToken, (ushort)(more | 0x10), 0xC1, o.Set.Rows.Count);
            }
            else w.Done(doneToken, (ushort)(more | 0x10), 0xC3, o.Count);
        }
        if (outs.Count == 0 && finalDone) w.Done(0xFD, 0, 0, 0);
    }

    void Transaction(byte[] p)
    {
        var r = new Reader(p, SkipHeaders(p));
        int request = r.UShort();
        var w = new W();
        try
        {
            var descriptor = new W();
            switch (request)
            {
                case 5:   // begin
                    db.Begin();
                    txDescriptor = ++txCounter;
                    descriptor.ULong((ulong)txDescriptor);
                    w.Byte(0xE3); w.UShort(11); w.Byte(8); w.Byte(8); w.Bytes(descriptor.ToArray()); w.Byte(0);
                    break;
                case 7:   // commit
                case 8:   // rollback
                    if (request == 7) db.Commit(); else db.Rollback();
                    descriptor.ULong((ulong)txDescriptor);
                    w.Byte(0xE3); w.UShort(11); w.Byte((byte)(request == 7 ? 9 : 10)); w.Byte(0); w.Byte(8); w.Bytes(descriptor.ToArray());
                    txDescriptor = 0;
                    break;
            }
            w.Done(0xFD, 0, 0, 0);
            Send(w);
        }
        catch (Exception e) { Fail(e, 0xFD); }
    }

    void Fail(Exception e, byte doneToken)
    {
        var w = new W();
        w.Error(e is SqlError se ? se.Number : 50000, 16, e.Message);
        w.Done(doneToken, 0x02, 0, 0);
        Send(w);
    }

    /// <summary>Token writer, little-endian as TDS wants.</summary>
    sealed class W
    {
        readonly MemoryStream m = new();
        public int Length => (int)m.Length;
        public byte[] ToArray() => m.ToArray();
        public void Byte(byte b) => m.WriteByte(b);
        public void Bytes(byte[] b) => m.Write(b);
        public void UShort(ushort v) { Span<byte> b = stackalloc byte[2]; BinaryPrimitives.WriteUInt16LittleEndian(b, v); m.Write(b); }
        public void UShortBE(ushort v) { Span<byte> b = stackalloc byte[2]; BinaryPrimitives.WriteUInt16BigEndian(b, v); m.Write(b); }
        public void UInt(uint v) { Span<byte> b = stackalloc byte[4]; BinaryPrimitives.WriteUInt32LittleEndian(b, v); m.Write(b); }
        public void ULong(ulong v) { Span<byte> b = stackalloc byte[8]; BinaryPrimitives.WriteUInt64LittleEndian(b, v); m.Write(b); }
        public void BVarchar(string s) { Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void UsVarchar(string s) { UShort((ushort)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        public void Done(byte token, ushort status, ushort cmd, long count)
        {
            Byte(token); UShort(status); UShort(cmd); ULong((ulong)Math.Max(count, 0));
        }

        public void EnvChange(byte type, string newValue, string oldValue)
        {
            Byte(0xE3); UShort((ushort)(3 + 2 * (newValue.Length + oldValue.Length))); Byte(type); BVarchar(newValue); BVarchar(oldValue);
        }

        public void Error(int number, byte severity, string message)
        {
            var e = new W();
            e.UInt((uint)number); e.Byte(1); e.Byte(severity); e.UsVarchar(message); e.BVarchar("sqlserver-standin"); e.BVarchar(""); e.UInt(1);
            Byte(0xAA); UShort((ushort)e.Length); Bytes(e.ToArray());
        }

        public void TypeInfo(char kind)
        {
            switch (kind)
            {
                case 'i': Byte(0x26); Byte(4); break;
                case 'l': Byte(0x26); Byte(8); break;
                case 'f': Byte(0x6D); Byte(8); break;
                case 'b': Byte(0x68); Byte(1); break;
                case 'x': Byte(0xA5); UShort(8000); break;
                case 'S': Byte(0xE7); UShort(0xFFFF); Bytes(Collation); break;
                default: Byte(0xE7); UShort(8000); Bytes(Collation); break;
            }
        }

        public void Value(char kind, object v)
        {
            switch (kind)
            {
                case 'i': if (v == null) Byte(0); else { Byte(4); UInt((uint)(int)v); } break;
                case 'l': if (v == null) Byte(0); else { Byte(8); ULong((ulong)(long)v); } break;
                case 'b': if (v == null) Byte(0); else { Byte(1); Byte((byte)((long)v != 0 ? 1 : 0)); } break;
                case 'f': if (v == null) Byte(0); else { Byte(8); ULong((ulong)BitConverter.DoubleToInt64Bits((double)v)); } break;
                case 'x':
                    if (v is byte[] bin) { UShort((ushort)bin.Length); Bytes(bin); } else UShort(0xFFFF);
                    break;
                case 'S':
                    if (v == null) { ULong(ulong.MaxValue); break; }
                    var big = Encoding.Unicode.GetBytes((string)v);
                    ULong((ulong)big.Length); UInt((uint)big.Length); Bytes(big); UInt(0);
                    break;
                default:
                    if (v == null) { UShort(0xFFFF); break; }
                    var b = Encoding.Unicode.GetBytes((string)v);
                    UShort((ushort)b.Length); Bytes(b);
                    break;
            }
        }
    }

    /// <summary>Reads RPC parameters: the TYPE_INFO and value of each type that SqlClient sends.</summary>
    sealed class Reader
    {
        readonly byte[] p;
        int at;
        public Reader(byte[] p, int at) { this.p = p; this.at = at; }
        public bool End => at >= p.Length;
        public byte Peek => p[at];
        public byte Byte() => p[at++];
        public int UShort() { int v = BinaryPrimitives.ReadUInt16LittleEndian(p.AsSpan(at)); at += 2; return v; }
        public string Unicode(int chars) { var s = Encoding.Unicode.GetString(p, at, chars * 2); at += chars * 2; return s; }
        byte[] Take(int n) { var b = p.AsSpan(at, n).ToArray(); at += n; return b; }

        byte[] Plp()
        {
            ulong total = BinaryPrimitives.ReadUInt64LittleEndian(p.AsSpan(at)); at += 8;
            if (total == ulong.MaxValue) return null;
            var m = new MemoryStream();
            while (true)
            {
                int chunk = (int)BinaryPrimitives.ReadUInt32LittleEndian(p.AsSpan(at)); at += 4;
                if (chunk == 0) return m.ToArray();
                m.Write(Take(chunk));
            }
        }

        public void TypedValue(RpcParam prm)
        {
            byte t = prm.Type = Byte();
            switch (t)
            {
                case 0x30: prm.Value = (long)Byte(); return;
                case 0x34: prm.Value = (long)BitConverter.ToInt16(Take(2)); return;
                case 0x38: prm.Value = (long)BitConverter.ToInt32(Take(4)); return;
                case 0x7F: prm.Value = BitConverter.ToInt64(Take(8)); return;
                case 0x32: prm.Value = Byte() != 0 ? 1L : 0L; return;
                case 0x3E: prm.Value = BitConverter.ToDouble(Take(8)); return;
                case 0x3B: prm.Value = (double)BitConverter.ToSingle(Take(4)); return;
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    prm.MaxLength = Byte();
                    int len = Byte();
                    if (len == 0) return;
                    var b = Take(len);
                    // Datetime parameters become text, uniqueidentifier its string form and money
                    // a double, so later code sees other types than SQL Server would keep.
                    prm.Value = t switch
                    {
                        0x26 => len switch { 1 => (long)b[0], 2 => (long)BitConverter.ToInt16(b), 4 => (long)BitConverter.ToInt32(b), _ => BitConverter.ToInt64(b) },
                        0x68 => b[0] != 0 ? 1L : 0L,
                        0x6D => len == 4 ? (double)BitConverter.ToSingle(b) : BitConverter.ToDouble(b),
                        0x6E => len == 4 ? BitConverter.ToInt32(b) / 10000.0 : (((long)BitConverter.ToInt32(b) << 32) | BitConverter.ToUInt32(b, 4)) / 10000.0,
                        0x6F => (len == 4
                            ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                            : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
                            .ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
                        _ => new Guid(b).ToString(),
                    };
                    return;
                }
                case 0x6A: case 0x6C:
                {
                    prm.MaxLength = Byte(); Byte(); int scale = Byte();
                    int len = Byte();
                    if (len == 0) return;
                    var b = Take(len);
                    var mag = new System.Numerics.BigInteger(b.AsSpan(1), isUnsigned: true);
                    prm.Value = (double)mag / Math.Pow(10, scale) * (b[0] == 1 ? 1 : -1);
                    return;
                }
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                {
                    prm.MaxLength = UShort();
                    Encoding enc = Encoding.Unicode;
                    if (t != 0xA5 && t != 0xAD)
                    {
                        var coll = Take(5);
                        if (t == 0xA7 || t == 0xAF) enc = Encoding.GetEncoding(new CultureInfo(coll[0] | (coll[1] << 8) | ((coll[2] & 0x0F) << 16)).TextInfo.ANSICodePage);
                    }
                    byte[] b;
                    if (prm.MaxLength == 0xFFFF) b = Plp();
                    else { int len = UShort(); b = len == 0xFFFF ? null : Take(len); }
                    prm.Value = b == null ? null : (t == 0xA5 || t == 0xAD) ? b : enc.GetString(b);
                    return;
                }
                default:
                    // Types not listed above fail here, such as date, time, datetime2,
                    // datetimeoffset and xml, though SQL Server takes them.
                    throw new SqlError($"Parameter type 0x{t:X2} is not supported by the stand-in.");
            }
        }
    }
}
