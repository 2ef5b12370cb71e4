// Stand-in for SQL Server: a TDS listener over SQLite, for local runs and tests of this project.
// Usage: SqlServer --port 1433 --data /tmp/sqldata --login sa:123 [--login user:pass ...] [--name SERVERNAME]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlStandIn
{
    static class Server
    {
        public static Dictionary<string, string> Logins = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public static string Name = "STANDIN";

        static int Main(string[] args)
        {
            int port = 1433; string data = "sqldata"; string host = "127.0.0.1";
            for (int i = 0; i < args.Length; i++)
            {
                string a = args[i], v = i + 1 < args.Length ? args[i + 1] : "";
                switch (a)
                {
                    case "--port": port = int.Parse(v); i++; break;
                    case "--data": data = v; i++; break;
                    case "--host": host = v; i++; break;
                    case "--name": Name = v; i++; break;
                    case "--login":
                        {
                            int k = v.IndexOf(':');
                            if (k < 0) { Console.Error.WriteLine("--login needs user:password"); return 2; }
                            Logins[v.Substring(0, k)] = v.Substring(k + 1); i++; break;
                        }
                    default: Console.Error.WriteLine("usage: SqlServer --port N --data DIR --login user:pass [--login ...] [--host ADDR] [--name NAME]"); return 2;
                }
            }
            // When no --login is given, this stub adds an sa login with a fixed password, unlike
            // SQL Server, where the sa password is chosen at setup.
            if (Logins.Count == 0) Logins["sa"] = "123";
            Directory.CreateDirectory(data);
            Database.Folder = Path.GetFullPath(data);
            SQLitePCL.Batteries_V2.Init();
            System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance);
            var l = new TcpListener(IPAddress.Parse(host), port);
            l.Start();
            Console.WriteLine("SQL Server stand-in listening on " + host + ":" + port + ", data in " + Database.Folder);
            while (true)
            {
                var c = l.AcceptTcpClient();
                c.NoDelay = true;
                var t = new Thread(() => new Session(c).Run()) { IsBackground = true };
                t.Start();
            }
        }
    }
}
