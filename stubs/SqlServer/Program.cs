// Stand-in for SQL Server (TDS) over MariaDB: settings and the listener on 127.0.0.1.
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

static class Settings
{
    static readonly Dictionary<string, string> file = Load();
    static Dictionary<string, string> Load()
    {
        var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        var f = Path.Combine(AppContext.BaseDirectory, "sqlserver.conf");
        if (File.Exists(f))
            foreach (var line in File.ReadAllLines(f))
            {
                int eq = line.IndexOf('=');
                if (eq > 0 && !line.TrimStart().StartsWith("#")) d[line[..eq].Trim()] = line[(eq + 1)..].Trim();
            }
        return d;
    }
    /// <summary>An environment variable, else the same key in sqlserver.conf beside the program, else the default.</summary>
    public static string Get(string key, string def)
    {
        var v = Environment.GetEnvironmentVariable(key);
        if (string.IsNullOrEmpty(v)) file.TryGetValue(key, out v);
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
