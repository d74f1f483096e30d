// Stand-in for SQL Server (TDS) over MariaDB: settings and the listener on 127.0.0.1.
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

static class Settings
{
    /// <summary>An environment variable, else the default.</summary>
    public static string Get(string key, string def)
    {
        var v = Environment.GetEnvironmentVariable(key);
        return string.IsNullOrEmpty(v) ? def : v;
    }
    public static int Port => int.Parse(Get("WATERCOST_SQL_PORT", "1433"));
    public static string Data => Get("WATERCOST_DATA", Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".data")));
    public static string FilesDir => Path.Combine(Data, "files");
    /// <summary>MySqlConnector server part: the socket when it exists, else 127.0.0.1 and the port.</summary>
    public static string MariaServer
    {
        get
        {
            var sock = Get("WATERCOST_MARIADB_SOCKET", Path.Combine(Data, "mariadb.sock"));
            return File.Exists(sock) ? $"Server={sock};Protocol=Unix" : $"Server=127.0.0.1;Port={Get("WATERCOST_MARIADB_PORT", "3307")}";
        }
    }
}

static class Program
{
    static void Main()
    {
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        Directory.CreateDirectory(Settings.FilesDir);
        // Accepts connections only on the loopback address, so only clients on this machine can
        // connect. A SQL Server instance with TCP enabled listens on all of the machine's
        // addresses by default.
        var listener = new TcpListener(IPAddress.Loopback, Settings.Port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{Settings.Port}");
        while (true)
        {
            var c = listener.AcceptTcpClient();
            c.NoDelay = true;
            new Thread(() => new Session(c).Run()) { IsBackground = true }.Start();
        }
    }
}
