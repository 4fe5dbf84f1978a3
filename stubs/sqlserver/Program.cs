// Stands in for SQL Server: a small TDS server on 127.0.0.1 that hands each statement to SQLite
// (see Engine.cs) and sends the answer back. It speaks only what the project's SQL code needs.
using System.Net;
using System.Net.Sockets;
using System.Text;

var options = new Dictionary<string, string>();
for (var i = 0; i + 1 < args.Length; i += 2) options[args[i].TrimStart('-')] = args[i + 1];
var catalog = new Catalog(Path.GetFullPath(options["data"]));
var listener = new TcpListener(IPAddress.Loopback, int.Parse(options["port"]));
listener.Start();
Console.WriteLine($"listening on 127.0.0.1:{options["port"]}");
while (true)
{
    var client = listener.AcceptTcpClient();
    var session = new Session(client.GetStream(), catalog, options["user"], options["password"]);
    new Thread(() => { try { session.Run(); } catch (Exception e) when (e is IOException or EndOfStreamException) { } finally { client.Close(); } }) { IsBackground = true }.Start();
}

/// <summary>One client connection: TDS packets in, token streams out.</summary>
class Session(Stream stream, Catalog catalog, string user, string password)
{
    const int PacketSize = 4096;
    readonly Engine engine = new(catalog);
    string loginDatabase = "master";
    byte[] descriptor = new byte[8];

    public void Run()
    {
        while (true)
        {
            var (type, reset, data) = ReadMessage();
            // On a reset flag this only selects the login database again, and Engine.Use does
            // nothing if it is already current. FMTONLY and NO_BROWSETABLE keep their settings,
            // whereas SQL Server's connection reset restores session state.
            if (reset) engine.Use(loginDatabase);
            var reply = new Tokens();
            switch (type)
            {
                case 0x12: Prelogin(reply); break;
                case 0x10: Login(data, reply); break;
                case 0x01: Batch(data, reply); break;
                case 0x03: Rpc(data, reply); break;
                case 0x0E: Transaction(data, reply); break;
                // An attention gets an immediate reply. Each request has already run to its end
                // before the next message is read, so, unlike SQL Server, nothing is cancelled.
                case 0x06: reply.Done(0x20, 0, 0); break;
                default: throw new IOException($"packet type {type}");
            }
            Send(reply.ToArray());
        }
    }

    (byte type, bool reset, byte[] data) ReadMessage()
    {
        var data = new MemoryStream();
        byte type; bool reset = false;
        var header = new byte[8];
        while (true)
        {
            stream.ReadExactly(header);
            type = header[0];
            reset |= (header[1] & 0x08) != 0;
            var body = new byte[(header[2] << 8 | header[3]) - 8];
            stream.ReadExactly(body);
            data.Write(body);
            if ((header[1] & 0x01) != 0) return (type, reset, data.ToArray());
        }
    }

    void Send(byte[] payload)
    {
        var offset = 0; byte id = 1;
        do
        {
            var n = Math.Min(PacketSize - 8, payload.Length - offset);
            var last = offset + n == payload.Length;
            stream.Write([0x04, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0]);
            stream.Write(payload, offset, n);
            offset += n;
        } while (offset < payload.Length);
        stream.Flush();
    }

    static void Prelogin(Tokens reply)
    {
        // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID (empty), MARS (off).
        byte[][] values = [[10, 50, 0x06, 0x40, 0, 0], [2], [0], [], [0]];
        var offset = values.Length * 5 + 1;
        for (var i = 0; i < values.Length; i++)
        {
            reply.W.Write((byte)i); reply.W.Write((byte)(offset >> 8)); reply.W.Write((byte)offset);
            reply.W.Write((byte)0); reply.W.Write((byte)values[i].Length);
            offset += values[i].Length;
        }
        reply.W.Write((byte)0xFF);
        foreach (var v in values) reply.W.Write(v);
    }

    void Login(byte[] d, Tokens reply)
    {
        string Field(int at, bool scrambled = false)
        {
            var offset = BitConverter.ToUInt16(d, at); var length = BitConverter.ToUInt16(d, at + 2) * 2;
            var bytes = d.AsSpan(offset, length).ToArray();
            if (scrambled) for (var i = 0; i < bytes.Length; i++) { var b = bytes[i] ^ 0xA5; bytes[i] = (byte)((b & 0x0F) << 4 | b >> 4); }
            return Encoding.Unicode.GetString(bytes);
        }
        var database = Field(68);
        if (Field(40) != user || Field(44, true) != password)
        {
            reply.Error(18456, 14, $"Login failed for user '{Field(40)}'.");
            reply.Done(0x02, 0, 0);
            return;
        }
        loginDatabase = database == "" ? "master" : database;
        try { engine.Use(loginDatabase); }
        catch (SqlError e) { reply.Error(4060, 11, e.Message); reply.Done(0x02, 0, 0); return; }
        reply.EnvChange(1, loginDatabase, "master");
        reply.EnvChangeBytes(7, [0x09, 0x04, 0xD0, 0x00, 0x34], []);
        reply.EnvChange(4, PacketSize.ToString(), PacketSize.ToString());
        var name = Encoding.Unicode.GetBytes("sqlserver-standin");
        reply.W.Write((byte)0xAD); reply.W.Write((ushort)(10 + name.Length));
        reply.W.Write((byte)1); reply.W.Write(new byte[] { 0x74, 0, 0, 4 });
        reply.W.Write((byte)(name.Length / 2)); reply.W.Write(name);
        reply.W.Write(new byte[] { 10, 50, 0x06, 0x40 });
        reply.Done(0, 0, 0);
    }

    static int SkipHeaders(byte[] d) => BitConverter.ToInt32(d, 0);

    void Batch(byte[] d, Tokens reply)
    {
        var start = SkipHeaders(d);
        Execute(reply, () => engine.Run(Encoding.Unicode.GetString(d, start, d.Length - start), []), false);
    }

    void Execute(Tokens reply, Func<List<Result>> run, bool inProc)
    {
        List<Result> results; SqlError error = null;
        try { results = run(); }
        catch (SqlError e) { error = e; results = e.Partial; }
        foreach (var r in results)
        {
            if (r.Names != null) reply.ResultSet(r);
            reply.Done((ushort)(0x01 | (r.Counted ? 0x10 : 0)), r.Names != null ? (ushort)0xC1 : (ushort)0xC3, r.Count, inProc);
        }
        // Every failure is reported as error 50000 with severity 16 and the SQLite or engine
        // message, rather than with SQL Server's own error number for that failure.
        if (error != null) reply.Error(50000, 16, error.Message);
        if (inProc) { reply.W.Write((byte)0x79); reply.W.Write(error == null ? 0 : -6); }
        reply.Done((ushort)(error == null ? 0 : 0x02), 0, 0, false, inProc);
    }

    void Rpc(byte[] d, Tokens reply)
    {
        var r = new BinaryReader(new MemoryStream(d));
        r.BaseStream.Position = SkipHeaders(d);
        var nameLength = r.ReadUInt16();
        // Only sp_executesql is recognized by procedure number; any other number gives an empty
        // name. SQL Server also serves other system procedures, such as sp_prepare, by number.
        var procedure = nameLength == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "") : Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2));
        r.ReadUInt16();
        var parameters = new List<(string Name, object Value)>();
        while (r.BaseStream.Position < d.Length)
        {
            var name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
            r.ReadByte();
            parameters.Add((name, TdsValue.Read(r)));
        }
        if (procedure == "sp_executesql")
        {
            // The parameter definition list in the second position is skipped rather than parsed,
            // and no output parameter values are sent back, unlike SQL Server.
            var vars = parameters.Skip(2).ToDictionary(p => p.Name.ToLowerInvariant(), p => p.Value);
            Execute(reply, () => engine.Run((string)parameters[0].Value, vars), true);
        }
        else
        {
            Execute(reply, () => engine.Call(procedure, parameters.ToDictionary(p => p.Name.ToLowerInvariant(), p => p.Value)), true);
        }
    }

    void Transaction(byte[] d, Tokens reply)
    {
        var request = BitConverter.ToUInt16(d, SkipHeaders(d));
        try
        {
            switch (request)
            {
                case 5:
                    engine.Transaction("BEGIN");
                    descriptor = BitConverter.GetBytes(DateTime.UtcNow.Ticks);
                    reply.EnvChangeBytes(8, descriptor, []);
                    break;
                case 7:
                    engine.Transaction("COMMIT");
                    reply.EnvChangeBytes(9, [], descriptor);
                    break;
                case 8:
                    engine.Transaction("ROLLBACK");
                    reply.EnvChangeBytes(10, [], descriptor);
                    break;
            }
            reply.Done(0, 0, 0);
        }
        catch (SqlError e) { reply.Error(50000, 16, e.Message); reply.Done(0x02, 0, 0); }
    }
}

/// <summary>A token stream being written.</summary>
class Tokens
{
    readonly MemoryStream buffer = new();
    public readonly BinaryWriter W;
    public Tokens() { W = new BinaryWriter(buffer, Encoding.Unicode); }
    public byte[] ToArray() { W.Flush(); return buffer.ToArray(); }

    public void Done(ushort status, ushort command, long count, bool inProc = false, bool proc = false)
    {
        W.Write((byte)(proc ? 0xFE : inProc ? 0xFF : 0xFD)); W.Write(status); W.Write(command); W.Write(count);
    }

    void BVarChar(string s) { W.Write((byte)s.Length); W.Write(Encoding.Unicode.GetBytes(s)); }

    public void EnvChange(byte type, string value, string old)
    {
        W.Write((byte)0xE3); W.Write((ushort)(3 + 2 * (value.Length + old.Length)));
        W.Write(type); BVarChar(value); BVarChar(old);
    }

    public void EnvChangeBytes(byte type, byte[] value, byte[] old)
    {
        W.Write((byte)0xE3); W.Write((ushort)(3 + value.Length + old.Length));
        W.Write(type); W.Write((byte)value.Length); W.Write(value); W.Write((byte)old.Length); W.Write(old);
    }

    public void Error(int number, byte severity, string message)
    {
        var server = "standin";
        W.Write((byte)0xAA); W.Write((ushort)(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4));
        W.Write(number); W.Write((byte)1); W.Write(severity);
        W.Write((ushort)message.Length); W.Write(Encoding.Unicode.GetBytes(message));
        BVarChar(server); BVarChar(""); W.Write(1);
    }

    public void ResultSet(Result r)
    {
        var types = r.Names.Select((_, i) => TdsValue.TypeOf(r, i)).ToArray();
        W.Write((byte)0x81); W.Write((ushort)r.Names.Count);
        for (var i = 0; i < r.Names.Count; i++)
        {
            var identity = r.Identity.Contains(r.Names[i]);
            W.Write(0); W.Write((ushort)(0x01 | (identity ? 0x10 : 0x08)));
            TdsValue.WriteType(W, types[i]);
            BVarChar(r.Names[i]);
        }
        if (r.BaseTable != null)
        {
            // TABNAME and COLINFO: base table and key columns, for SqlCommandBuilder.
            W.Write((byte)0xA4); W.Write((ushort)(3 + 2 * r.BaseTable.Length));
            W.Write((byte)1); W.Write((ushort)r.BaseTable.Length); W.Write(Encoding.Unicode.GetBytes(r.BaseTable));
            W.Write((byte)0xA5); W.Write((ushort)(3 * r.Names.Count));
            for (var i = 0; i < r.Names.Count; i++)
            {
                W.Write((byte)(i + 1)); W.Write((byte)1); W.Write((byte)(r.Keys.Contains(r.Names[i]) ? 0x08 : 0));
            }
        }
        foreach (var row in r.Rows)
        {
            W.Write((byte)0xD1);
            for (var i = 0; i < row.Length; i++) TdsValue.Write(W, types[i], row[i]);
        }
    }
}
