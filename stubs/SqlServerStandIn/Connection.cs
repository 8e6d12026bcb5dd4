/*
 * Speaks the server side of TDS over one TCP connection: it joins packets into messages, answers
 * prelogin, login, SQL batches, RPCs, transaction requests and attentions, and cuts replies into
 * packets of the negotiated size. Unlike SQL Server, it runs no SQL. Each statement is matched as
 * text against the DataFile, and the result sets, row counts or errors stored there are sent back.
 * They can come after a delay, and an attention during that delay cancels them.
 */
using System.Diagnostics;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

// One client connection: reads TDS messages, answers each one.
sealed class Connection
{
    const byte TabularResult = 0x04;
    const int DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
    const int TokDone = 0xFD, TokDoneProc = 0xFE, TokDoneInProc = 0xFF;
    const uint TdsVersion = 0x74000004; // TDS 7.4
    static readonly string ServerName = Environment.MachineName;
    static readonly string[] ProcNames =
    {
        "", "sp_cursor", "sp_cursoropen", "sp_cursorprepare", "sp_cursorexecute", "sp_cursorprepexec", "sp_cursorunprepare",
        "sp_cursorfetch", "sp_cursoroption", "sp_cursorclose", "sp_executesql", "sp_prepare", "sp_execute", "sp_prepexec",
        "sp_prepexecrpc", "sp_unprepare",
    };

    readonly TcpClient client;
    readonly NetworkStream net;
    readonly int id;
    readonly DataFile data;
    readonly Log log;
    int packetSize = 4096;
    byte packetId;
    long transactions;
    byte[] transaction = Array.Empty<byte>();

    public Connection(TcpClient client, int id, DataFile data, Log log)
    {
        this.client = client;
        net = client.GetStream();
        this.id = id;
        this.data = data;
        this.log = log;
    }

    public void Run()
    {
        log.Write(id, $"connected from {client.Client.RemoteEndPoint}");
        try
        {
            while (ReadMessage() is var (type, status, body))
            {
                if ((status & 0x18) != 0) log.Write(id, "reset connection");
                switch (type)
                {
                    case 0x12: PreLogin(); break;
                    case 0x10: Login(body); break;
                    case 0x01: Batch(body); break;
                    case 0x03: Rpc(body); break;
                    case 0x0E: TransactionRequest(body); break;
                    case 0x06: Attention(); break;
                    default:
                        log.Write(id, $"unsupported message type 0x{type:X2}");
                        var t = new TokenWriter();
                        t.Message(true, 40000, 16, $"The stand-in does not support TDS message type 0x{type:X2}.", ServerName);
                        t.Done(TokDone, DoneError, 0, 0);
                        Send(TabularResult, t.ToArray());
                        break;
                }
            }
        }
        catch (Exception e) when (e is IOException or SocketException or ObjectDisposedException) { }
        catch (Exception e) { log.Write(id, "failed: " + e); }
        finally
        {
            client.Close();
            log.Write(id, "disconnected");
        }
    }

    (byte type, byte status, byte[] body)? ReadMessage()
    {
        var body = new MemoryStream();
        var header = new byte[8];
        byte status = 0;
        do
        {
            if (!ReadExact(header)) return null;
            status |= header[1];
            var chunk = new byte[(header[2] << 8 | header[3]) - 8];
            if (!ReadExact(chunk)) return null;
            body.Write(chunk);
        } while ((header[1] & 0x01) == 0);
        return (header[0], status, body.ToArray());
    }

    bool ReadExact(byte[] buffer)
    {
        try { net.ReadExactly(buffer); return true; }
        catch (EndOfStreamException) { return false; }
    }

    void Send(byte type, byte[] payload)
    {
        var output = new MemoryStream();
        int max = packetSize - 8, offset = 0;
        do
        {
            int n = Math.Min(max, payload.Length - offset);
            bool last = offset + n >= payload.Length;
            output.Write(new byte[] { type, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), (byte)(id >> 8), (byte)id, ++packetId, 0 });
            output.Write(payload, offset, n);
            offset += n;
        } while (offset < payload.Length);
        net.Write(output.ToArray());
    }

    void PreLogin()
    {
        // option token, offset (big-endian), length (big-endian); then the data
        var options = new (byte token, byte[] value)[]
        {
            (0x00, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }), // VERSION 15.0.2000
            (0x01, new byte[] { 0x02 }),                    // ENCRYPTION: not supported
            (0x02, new byte[] { 0 }),                       // INSTOPT
            (0x03, BitConverter.GetBytes(id)),              // THREADID
            (0x04, new byte[] { 0 }),                       // MARS off
        };
        var head = new MemoryStream();
        var tail = new MemoryStream();
        int offset = options.Length * 5 + 1;
        foreach (var (token, value) in options)
        {
            int at = offset + (int)tail.Length;
            head.Write(new byte[] { token, (byte)(at >> 8), (byte)at, 0, (byte)value.Length });
            tail.Write(value);
        }
        head.WriteByte(0xFF);
        head.Write(tail.ToArray());
        Send(TabularResult, head.ToArray());
    }

    void Login(byte[] p)
    {
        string Field(int at) => Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, at), BitConverter.ToUInt16(p, at + 2) * 2);
        uint clientVersion = BitConverter.ToUInt32(p, 4);
        int requested = BitConverter.ToInt32(p, 8);
        bool integrated = (p[25] & 0x80) != 0;
        // Any user, password, integrated-security token and database name are accepted, and the
        // reply always says the database changed. SQL Server would reject bad credentials or an
        // unknown database.
        string database = Field(68);
        if (database.Length == 0) database = "master";
        log.Write(id, $"login: user '{Field(40)}', host '{Field(36)}', app '{Field(48)}', server '{Field(52)}', database '{database}'" +
            $", TDS 0x{clientVersion:X8}, packet size {requested}{(integrated ? ", integrated security (accepted as is)" : "")}");

        int size = requested == 0 ? 4096 : Math.Clamp(requested, 512, 32767);
        var t = new TokenWriter();
        t.EnvChange(1, database, "master");
        t.Message(false, 5701, 0, $"Changed database context to '{database}'.", ServerName);
        t.EnvChange(7, TokenWriter.Collation, Array.Empty<byte>());
        t.EnvChange(2, "us_english", "");
        t.LoginAck(TdsVersion, "Microsoft SQL Server", 15, 0, 2000);
        t.EnvChange(4, size.ToString(), packetSize.ToString());
        t.Done(TokDone, 0, 0, 0);
        Send(TabularResult, t.ToArray());
        packetSize = size;
    }

    // TDS 7.2+ requests start with ALL_HEADERS: a 4-byte total length that covers itself.
    static int SkipAllHeaders(byte[] b)
    {
        if (b.Length < 4) return 0;
        int total = BitConverter.ToInt32(b, 0);
        return total >= 4 && total <= b.Length ? total : 0;
    }

    void Batch(byte[] body)
    {
        int start = SkipAllHeaders(body);
        string text = Encoding.Unicode.GetString(body, start, body.Length - start);
        var t = new TokenWriter();
        if (Answer(t, "batch", text, text, "", false, true, Array.Empty<(string, object)>())) Send(TabularResult, t.ToArray());
    }

    void Rpc(byte[] body)
    {
        var r = new Reader(body, SkipAllHeaders(body));
        var t = new TokenWriter();
        while (!r.End)
        {
            int nameLength = r.U16();
            string name = nameLength == 0xFFFF ? ProcName(r.U16()) : r.Ucs2(nameLength);
            r.U16(); // option flags
            var parameters = new List<(string name, object value)>();
            string problem = "";
            while (!r.End && r.B[r.P] is not (0x80 or 0xFF or 0xFE))
            {
                try
                {
                    string pname = r.Ucs2(r.U8());
                    r.U8(); // status flags
                    parameters.Add((pname, r.Value()));
                }
                catch (Exception e) when (e is NotSupportedException or ArgumentException or IndexOutOfRangeException)
                {
                    problem = $" [parameters after #{parameters.Count} not read: {e.Message}]";
                    r.P = r.B.Length;
                }
            }
            bool last = r.End;
            if (!last) r.P++; // batch separator between RPCs

            string Join(IEnumerable<(string name, object value)> ps) =>
                string.Join(", ", ps.Select(x => (x.name.Length > 0 ? x.name + "=" : "") + Reader.Format(x.value)));
            string kind, text, logged;
            if (name == "sp_executesql" && parameters.Count > 0 && parameters[0].value is string statement)
            {
                kind = "rpc sp_executesql";
                text = statement;
                logged = Join(parameters.Skip(2));
            }
            else
            {
                kind = "proc";
                text = (name + " " + Join(parameters)).Trim();
                logged = "";
            }
            if (!Answer(t, kind, text, text, logged + problem, true, last, parameters)) return;
        }
        Send(TabularResult, t.ToArray());
    }

    static string ProcName(int procId) => procId < ProcNames.Length ? ProcNames[procId] : $"proc#{procId}";

    // Appends the answer for one statement; false when the client cancelled it (attention already answered).
    bool Answer(TokenWriter t, string kind, string logText, string matchText, string parameters, bool rpc, bool lastInRequest,
        IEnumerable<(string name, object value)> values)
    {
        var entry = data.Find(matchText, parameters);
        data.Keep(entry, values);
        var sb = new StringBuilder(kind);
        foreach (var line in logText.Split('\n')) sb.Append("\n    ").Append(line.TrimEnd('\r'));
        if (parameters.Length > 0) sb.Append("\n    params: ").Append(parameters);
        sb.Append("\n    answer: ").Append(entry == null ? "none" : $"line {entry.Line}: == {entry.Match}");
        log.Write(id, sb.ToString());

        if (entry != null && entry.DelayMs > 0 && WaitForAttention(entry.DelayMs))
        {
            Attention();
            return false;
        }
        int doneToken = rpc ? TokDoneInProc : TokDone;
        // A statement with no matching entry gets only DONE tokens, with no result set and no
        // error, where SQL Server would run it.
        var items = entry?.Items ?? new List<object>();
        for (int i = 0; i < items.Count; i++)
        {
            int more = rpc || i < items.Count - 1 || !lastInRequest ? DoneMore : 0;
            switch (items[i])
            {
                case ResultSet rs:
                    t.ColMetadata(rs.Columns);
                    var rows = rs.Rows.Select(data.Fill).Where(row => row != null).ToList();
                    foreach (var row in rows) t.Row(rs.Columns, row);
                    t.Done(doneToken, DoneCount | more, 0xC1, rows.Count); // 0xC1: SELECT
                    break;
                case RowsAffected ra:
                    t.Done(doneToken, DoneCount | more, 0, ra.Count);
                    break;
                case ErrorReply er:
                    t.Message(true, er.Number, 16, er.Message, ServerName);
                    t.Done(doneToken, DoneError | more, 0, 0);
                    break;
            }
        }
        if (rpc)
        {
            // The return status is always 0 and no output parameter values are sent, whatever the
            // call. SQL Server returns the procedure's own status and output values.
            t.ReturnStatus(0);
            t.Done(TokDoneProc, lastInRequest ? 0 : DoneMore, 0, 0);
        }
        else if (items.Count == 0)
            t.Done(TokDone, lastInRequest ? 0 : DoneMore, 0, 0);
        return true;
    }

    // Waits, but stops early (true) when the client sends an attention.
    bool WaitForAttention(int ms)
    {
        var clock = Stopwatch.StartNew();
        while (clock.ElapsedMilliseconds < ms)
        {
            if (client.Available > 0)
            {
                var message = ReadMessage() ?? throw new IOException("closed");
                if (message.type == 0x06) return true;
                log.Write(id, $"message type 0x{message.type:X2} ignored while busy");
            }
            Thread.Sleep(10);
        }
        return false;
    }

    void Attention()
    {
        log.Write(id, "attention");
        var t = new TokenWriter();
        t.Done(TokDone, DoneAttn, 0, 0);
        Send(TabularResult, t.ToArray());
    }

    void TransactionRequest(byte[] body)
    {
        var r = new Reader(body, SkipAllHeaders(body));
        int request = r.U16();
        var t = new TokenWriter();
        string what = $"transaction request {request}";
        // Only begin, commit and rollback change state; other request types, such as save, get a
        // bare DONE. The transaction name is read and dropped, so a rollback to a savepoint ends
        // the whole transaction here, unlike SQL Server.
        switch (request)
        {
            case 5: // begin
                Begin(t);
                what = "begin transaction";
                break;
            case 7: case 8: // commit, rollback
                t.EnvChange(request == 7 ? 9 : 10, Array.Empty<byte>(), transaction);
                transaction = Array.Empty<byte>();
                what = request == 7 ? "commit" : "rollback";
                r.Ucs2(r.U8());
                if (!r.End && (r.U8() & 0x01) != 0) { Begin(t); what += " and begin transaction"; }
                break;
        }
        log.Write(id, what);
        t.Done(TokDone, 0, 0, 0);
        Send(TabularResult, t.ToArray());
    }

    void Begin(TokenWriter t)
    {
        transaction = BitConverter.GetBytes((long)id << 32 | ++transactions);
        t.EnvChange(8, transaction, Array.Empty<byte>());
    }
}
