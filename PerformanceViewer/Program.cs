using System;
using System.Windows.Forms;

namespace PerformanceViewer
{
    static class Program
    {
        /// <summary>
        /// The first argument is the server to connect to (DatabaseHealth2 passes it).
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.Run(new PerformanceViewer(args.Length > 0 ? args[0] : ""));
        }
    }
}
