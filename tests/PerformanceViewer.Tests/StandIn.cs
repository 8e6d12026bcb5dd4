using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;

namespace PerformanceViewer.Tests
{
    /// <summary>
    /// The SQL Server stand-in (stubs/SqlServerStandIn, built by tests/run, path in STANDIN) on a
    /// free port of this machine, answering from a copy of a data file under tests/data (DataPath;
    /// the stand-in reads it again when it changes).
    /// </summary>
    class StandIn : IDisposable
    {
        public readonly string DataPath = Path.GetTempFileName();
        public readonly string LogPath = Path.GetTempFileName();
        public readonly string Server;
        readonly Process process;

        public StandIn(string dataFile)
        {
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "data", dataFile), DataPath, true);
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Server = "127.0.0.1," + port;
            process = Process.Start(new ProcessStartInfo(Environment.GetEnvironmentVariable("STANDIN"), string.Format("{0} \"{1}\" \"{2}\"", port, DataPath, LogPath)) { UseShellExecute = false });
            for (int i = 0; i < 100; i++)
            {
                try { using (new TcpClient("127.0.0.1", port)) break; }
                catch (SocketException) { System.Threading.Thread.Sleep(100); }
            }
        }

        /// <summary>
        /// What the stand-in logged: every statement received and the entry that answered it.
        /// </summary>
        public string Log()
        {
            using (var r = new StreamReader(new FileStream(LogPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                return r.ReadToEnd();
        }

        public void Dispose()
        {
            if (!process.HasExited) process.Kill();
            process.WaitForExit();
        }
    }
}
