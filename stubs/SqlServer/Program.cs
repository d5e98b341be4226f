// Stand-in for a Microsoft SQL Server instance: `mono SqlServer.exe PORT SCHEMA.sql DATABASE.db`
// listens on 127.0.0.1:PORT and keeps the data in the SQLite file DATABASE.db (created from SCHEMA.sql).
using System;
using System.Threading;

namespace SqlServerStandIn
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            if (args.Length != 3) { Console.Error.WriteLine("usage: SqlServer.exe PORT SCHEMA.sql DATABASE.db"); Environment.Exit(2); }
            var server = new TdsServer(new SqlEngine(args[1], args[2]), int.Parse(args[0]));
            server.Start();
            Console.WriteLine("SQL Server stand-in on 127.0.0.1," + server.Port);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
