// Stand-in for SQL Server, which can't be had on these machines: a program that listens on the loopback address
// as SQL Server does, speaks TDS to SqlClient and hands each database and statement to PostgreSQL. Each SQL Server
// database is a PostgreSQL database; a batch is parsed with ScriptDom, its control flow and variables run here
// (Runner), and every query, data or DDL statement goes to PostgreSQL as the generator (Translation/) writes it.
// Started by start.sh; arguments: --port 1433 --pg-host 127.0.0.1 --pg-port 5433 --log FILE.
using System.Net;
using System.Net.Sockets;

namespace SqlServerStandIn
{
    sealed class Settings
    {
        public int Port = 1433, PgPort = 5433;
        public string PgHost = "127.0.0.1", LogFile, ServerName = Environment.MachineName;
    }

    public static class Program
    {
        static readonly object LogLock = new();
        static string _logFile;

        /// <summary>One line to the log: a construct not translated, a refused login, a PostgreSQL error.</summary>
        internal static void Log(string line)
        {
            line = $"{DateTime.UtcNow:yyyy-MM-dd HH:mm:ss} {line}";
            lock (LogLock)
            {
                Console.Error.WriteLine(line);
                if (_logFile != null) File.AppendAllText(_logFile, line + Environment.NewLine);
            }
        }

        public static int Main(string[] args)
        {
            var cfg = new Settings();
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--port": cfg.Port = int.Parse(args[i + 1]); break;
                    case "--pg-host": cfg.PgHost = args[i + 1]; break;
                    case "--pg-port": cfg.PgPort = int.Parse(args[i + 1]); break;
                    case "--log": cfg.LogFile = args[i + 1]; break;
                    default: Console.Error.WriteLine($"unknown argument {args[i]}"); return 2;
                }
            }
            _logFile = cfg.LogFile;
            var listener = new TcpListener(IPAddress.Loopback, cfg.Port);
            listener.Start();
            Log($"listening on 127.0.0.1:{cfg.Port}, PostgreSQL at {cfg.PgHost}:{cfg.PgPort}");
            while (true)
            {
                var client = listener.AcceptTcpClient();
                client.NoDelay = true;
                new Thread(() => new Session(cfg, client).Run()) { IsBackground = true }.Start();
            }
        }
    }
}
