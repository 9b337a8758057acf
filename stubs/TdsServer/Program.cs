// SQL Server stand-in for this machine: a TDS 7.4 listener on 127.0.0.1 that runs the programs'
// T-SQL on PostgreSQL (one PostgreSQL database per SQL Server database).
// Settings: --port N (or TDS_PORT, default 14330); --pg "<Npgsql connection string>" (or TDS_PG,
// default Host=127.0.0.1;Port=5432;Username=postgres;Password=postgres); --log (or TDS_LOG=1) prints each statement;
// --user / --password (or TDS_USER / TDS_PASSWORD, default sa / sa): the SQL login it accepts besides
// those CREATE LOGIN ... WITH PASSWORD makes (kept in the table tds_logins of the postgres database).
using System.Net;
using System.Net.Sockets;

namespace TdsServer;

static class Program
{
    public static string PgBase = "Host=127.0.0.1;Port=5432;Username=postgres;Password=postgres";
    public static bool Log;
    public static string User = "sa", Password = "sa";

    static void Main(string[] args)
    {
        int port = int.TryParse(Environment.GetEnvironmentVariable("TDS_PORT"), out var p) ? p : 14330;
        PgBase = Environment.GetEnvironmentVariable("TDS_PG") ?? PgBase;
        Log = Environment.GetEnvironmentVariable("TDS_LOG") == "1";
        User = Environment.GetEnvironmentVariable("TDS_USER") ?? User;
        Password = Environment.GetEnvironmentVariable("TDS_PASSWORD") ?? Password;
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
            else if (args[i] == "--pg" && i + 1 < args.Length) PgBase = args[++i];
            else if (args[i] == "--log") Log = true;
            else if (args[i] == "--user" && i + 1 < args.Length) User = args[++i];
            else if (args[i] == "--password" && i + 1 < args.Length) Password = args[++i];
        }
        using (var c = Session.Open("postgres"))
            new Npgsql.NpgsqlCommand("CREATE TABLE IF NOT EXISTS tds_logins (name text PRIMARY KEY, password text NOT NULL)", c).ExecuteNonQuery();
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine("TdsServer listening on 127.0.0.1:" + port);
        while (true)
        {
            var client = listener.AcceptTcpClient();
            client.NoDelay = true;
            var t = new Thread(() =>
            {
                try { new Session(client.GetStream()).Run(); }
                catch (Exception e) { if (Log) Console.WriteLine("session ended: " + e.Message); }
                finally { client.Close(); }
            }) { IsBackground = true };
            t.Start();
        }
    }
}
