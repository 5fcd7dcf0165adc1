// Stand-in for Microsoft SQL Server (it can't be had here). It listens on a loopback port,
// speaks as much TDS 7.4 as the System.Data.SqlClient of Mono sends, and hands each statement
// to SQLite (Microsoft.Data.Sqlite) on one database file. A new file gets the schema first.
//
//   dotnet SqlServer.dll --port 14330 --db run/lp.db --schema DraleLia/src/App_Data/schema.sql [--data more.sql]
using System.Net;
using System.Net.Sockets;
using Microsoft.Data.Sqlite;

namespace SqlServerStub;

public static class Program
{
    public static int Main(string[] args)
    {
        int port = 14330;
        string db = "lp.db";
        var scripts = new List<string>();
        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[i + 1]); break;
                case "--db": db = args[i + 1]; break;
                case "--schema": case "--data": scripts.Add(args[i + 1]); break;
                default: Console.Error.WriteLine("unknown option " + args[i]); return 2;
            }
        }

        string connectionString = new SqliteConnectionStringBuilder { DataSource = db, DefaultTimeout = 30 }.ToString();
        bool isNew = !File.Exists(db);
        using (var conn = new SqliteConnection(connectionString))
        {
            conn.Open();
            Exec(conn, "PRAGMA journal_mode=WAL");
            try
            {
                if (isNew)
                    foreach (string script in scripts)
                        foreach (string batch in Translator.SplitBatches(File.ReadAllText(script)))
                            foreach (string stmt in Translator.SplitStatements(batch))
                                Exec(conn, Translator.ToSqlite(stmt));
            }
            catch (SqliteException)
            {
                conn.Close();
                SqliteConnection.ClearAllPools();
                File.Delete(db);   // a half-made database would not get its schema again
                throw;
            }
        }

        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, database {db}");
        while (true)
        {
            TcpClient client = listener.AcceptTcpClient();
            client.NoDelay = true;
            new Thread(() => new TdsSession(client, connectionString).Run()) { IsBackground = true }.Start();
        }
    }

    public static void Exec(SqliteConnection conn, string sql)
    {
        using var cmd = conn.CreateCommand();
        cmd.CommandText = sql;
        cmd.ExecuteNonQuery();
    }
}
