// SqlServerStandIn: a stand-in for Microsoft SQL Server that answers from a data file. It is not a database
// and runs no SQL: each batch or procedure call it receives is answered with the first entry of the data file
// whose match text the batch contains (or with an empty reply). It speaks enough TDS (PRELOGIN without TLS,
// LOGIN7, SQL batch, RPC, attention, transaction manager requests) for SqlClient programs to connect.
// Usage: SqlServerStandIn <port> <datafile> <logfile>
using System.Net;
using System.Net.Sockets;

namespace SqlServerStandIn;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length != 3 || !int.TryParse(args[0], out int port))
        {
            Console.Error.WriteLine("usage: SqlServerStandIn <port> <datafile> <logfile>");
            return 2;
        }
        var log = new Log(args[2]);
        var data = new DataFile(Path.GetFullPath(args[1]), log);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        log.Write(0, $"listening on 127.0.0.1:{port}, data file {Path.GetFullPath(args[1])}");
        Console.WriteLine($"SqlServerStandIn listening on 127.0.0.1:{port}");
        int next = 0;
        while (true)
        {
            var client = listener.AcceptTcpClient();
            var conn = new Connection(client, Interlocked.Increment(ref next), data, log);
            new Thread(conn.Run) { IsBackground = true }.Start();
        }
    }
}

sealed class Log
{
    readonly StreamWriter writer;
    readonly object gate = new();

    public Log(string path)
    {
        writer = new StreamWriter(new FileStream(path, FileMode.Append, FileAccess.Write, FileShare.ReadWrite));
    }

    public void Write(int conn, string text)
    {
        lock (gate)
        {
            writer.WriteLine($"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} #{conn} {text}");
            writer.Flush();
        }
    }
}
