// SQL Server stand-in (not SQL Server): listens for TDS on 127.0.0.1 (port 1433 unless --port says
// otherwise), answers the SQL Server Browser's instance query on UDP 1434 with that port, runs the
// T-SQL scripts given with --run first, and keeps one SQLite file per database in --data.
using System.Net;
using System.Net.Sockets;
using System.Text;
using SqlServerStandin;

int port = 1433, browserPort = 1434;
string data = "data";
var scripts = new List<string>();
for (int i = 0; i < args.Length; i++)
{
    switch (args[i])
    {
        case "--port": port = int.Parse(args[++i]); break;
        case "--browser-port": browserPort = int.Parse(args[++i]); break;
        case "--data": data = args[++i]; break;
        case "--run": scripts.Add(args[++i]); break;
        default: Console.Error.WriteLine("usage: sqlserver-standin [--port N] [--browser-port N|0] [--data DIR] [--run script.sql]..."); return 2;
    }
}
Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
Directory.CreateDirectory(data);
using (var setup = new Session(data, "master", Environment.MachineName))
{
    foreach (var script in scripts)
    {
        foreach (var batch in System.Text.RegularExpressions.Regex.Split(File.ReadAllText(script), @"^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.Multiline | System.Text.RegularExpressions.RegexOptions.IgnoreCase))
        {
            try { setup.ExecuteBatch(batch, null); }
            catch (Exception e) { Console.Error.WriteLine($"{script}: {e.Message}\n{batch.Trim()}"); return 1; }
        }
    }
}

var listeners = new List<TcpListener>();
foreach (var address in new[] { IPAddress.Loopback, IPAddress.IPv6Loopback })
{
    try { var l = new TcpListener(address, port); l.Start(); listeners.Add(l); }
    catch (SocketException) when (address.Equals(IPAddress.IPv6Loopback)) { }
}
if (browserPort > 0)
{
    foreach (var address in new[] { IPAddress.Loopback, IPAddress.IPv6Loopback })
    {
        try
        {
            var udp = new UdpClient(new IPEndPoint(address, browserPort));
            new Thread(() => Browser(udp, port)) { IsBackground = true }.Start();
        }
        catch (SocketException e) { if (address.Equals(IPAddress.Loopback)) Console.Error.WriteLine("browser: " + e.Message); }
    }
}
Console.WriteLine($"sqlserver-standin: listening on 127.0.0.1:{port}, data in {Path.GetFullPath(data)}");
foreach (var l in listeners.Skip(1)) new Thread(() => Accept(l, data)) { IsBackground = true }.Start();
Accept(listeners[0], data);
return 0;

static void Accept(TcpListener listener, string data)
{
    while (true)
    {
        var client = listener.AcceptTcpClient();
        client.NoDelay = true;
        new Thread(() => new TdsSession(client, data).Run()) { IsBackground = true }.Start();
    }
}

// SSRP: 0x03 (all instances) or 0x04 + instance name; the answer names the instance and its TCP port.
static void Browser(UdpClient udp, int port)
{
    while (true)
    {
        IPEndPoint from = null;
        var req = udp.Receive(ref from);
        if (req.Length == 0 || (req[0] != 3 && req[0] != 4)) continue;
        string instance = req[0] == 4 ? Encoding.ASCII.GetString(req, 1, req.Length - 1).TrimEnd('\0') : "MSSQLSERVER";
        var text = Encoding.ASCII.GetBytes($"ServerName;{Environment.MachineName};InstanceName;{instance};IsClustered;No;Version;15.0.2000.5;tcp;{port};;");
        var resp = new byte[text.Length + 3];
        resp[0] = 5;
        BitConverter.TryWriteBytes(resp.AsSpan(1), (ushort)text.Length);
        text.CopyTo(resp, 3);
        udp.Send(resp, resp.Length, from);
    }
}
