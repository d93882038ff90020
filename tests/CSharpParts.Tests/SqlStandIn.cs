/*
 * Runs the script under stubs/sqlserver as a separate process on a free loopback port, with its
 * data and log in a new temporary folder, and blocks until the port accepts connections. Tests
 * connect through Server as sa, and Scalar opens one connection per call to the named database.
 * Dispose kills the script's process group.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Data.SqlClient;

namespace CSharpParts.Tests
{
    /// <summary>Starts the SQL Server stand-in (stubs/sqlserver) on a free port for the tests.</summary>
    public sealed class SqlStandIn : IDisposable
    {
        public readonly string Root;
        public readonly string Work;
        public readonly int Port;
        private readonly Process proc;

        public SqlStandIn()
        {
            Root = AppDomain.CurrentDomain.BaseDirectory;
            // Walks up the parent directories from the test binaries' folder until it finds the
            // script.
            while (!File.Exists(Path.Combine(Root, "stubs", "sqlserver", "sqlserver.sh")))
                Root = Path.GetDirectoryName(Root.TrimEnd('/'));
            Work = Path.Combine(Path.GetTempPath(), "csharpparts-" + Guid.NewGuid().ToString("N").Substring(0, 8));
            Directory.CreateDirectory(Work);
            // Port 0 makes the OS pick a free port, and the listener is stopped again so the
            // script can bind that port.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            Port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            // setsid runs the script in its own session. Dispose relies on this when it kills the
            // process group by proc.Id, and output goes to sql.log.
            proc = Process.Start(new ProcessStartInfo("setsid", "bash -c 'exec bash stubs/sqlserver/sqlserver.sh --port " + Port + " --data " + Work + "/sqldata > " + Work + "/sql.log 2>&1'")
            { WorkingDirectory = Root, UseShellExecute = false });
            // Polls up to 240 times at 500 ms, roughly 120 s, and stops early if the process
            // exits. After that it throws with the log contents.
            for (int i = 0; i < 240 && !proc.HasExited; i++)
            {
                try { using (new TcpClient("127.0.0.1", Port)) return; }
                catch (SocketException) { System.Threading.Thread.Sleep(500); }
            }
            throw new Exception("SQL Server stand-in did not start: " + File.ReadAllText(Work + "/sql.log"));
        }

        public string Server => "127.0.0.1," + Port;

        public object Scalar(string db, string sql)
        {
            using (var cn = new SqlConnection("Data Source=" + Server + ";Initial Catalog=" + db + ";User ID=sa;Password=pw"))
            {
                cn.Open();
                return new SqlCommand(sql, cn).ExecuteScalar();
            }
        }

        public void Dispose()
        {
            // The negative id in "-- -pid" makes kill signal the whole process group. Any error is
            // ignored.
            try { Process.Start("kill", "-- -" + proc.Id).WaitForExit(); } catch { }
        }
    }
}
