// Stand-in for SQL Server: answers SqlClient (TDS) on 127.0.0.1 and the SQL Browser on UDP 1434, keeping each database in a SQLite file.
using System.Net;
using System.Net.Sockets;
using System.Text;
class Program {
  static int Main(string[] args) {
    int port = 1433, parent = 0; bool needBrowser = false, noBrowser = false; string data = Path.Combine(Directory.GetCurrentDirectory(), "data"); var scripts = new List<string>();
    for (int i = 0; i < args.Length; i++) {
      if (args[i] == "--port") port = int.Parse(args[++i]);
      else if (args[i] == "--data") data = args[++i];
      else if (args[i] == "--script") scripts.Add(args[++i]);
      else if (args[i] == "--need-browser") needBrowser = true;
      else if (args[i] == "--no-browser") noBrowser = true;
      else if (args[i] == "--parent") parent = int.Parse(args[++i]);
      else { Console.Error.WriteLine("usage: SqlServer [--port 1433] [--data folder] [--script file.sql]... [--need-browser | --no-browser] [--parent pid]"); return 2; }
    }
    Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
    var server = new Server(Path.GetFullPath(data), port);
    foreach (var s in scripts) {
      var ses = new Session(server, "master");
      foreach (var batch in Server.SplitGo(File.ReadAllText(s))) {
        var r = new TdsWriter(); ses.RunBatch(batch, r);
        if (ses.LastError != null) { Console.Error.WriteLine($"{s}: {ses.LastError}"); return 1; }
      }
      ses.Close();
    }
    var tcp = new TcpListener(IPAddress.Loopback, port); tcp.Start(); port = ((IPEndPoint)tcp.LocalEndpoint).Port;
    bool browser = !noBrowser;
    if (browser) try { var udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 1434)); new Thread(() => Browse(udp, port)) { IsBackground = true }.Start(); }
    catch (SocketException) {
      browser = false; Console.Error.WriteLine("UDP 127.0.0.1:1434 is taken: instance names are not answered by this process");
      if (needBrowser) return 3;
    }
    if (parent > 0) new Thread(() => { // ends with the process that started it
      while (true) { Thread.Sleep(1000); try { if (System.Diagnostics.Process.GetProcessById(parent).HasExited) Environment.Exit(0); } catch (ArgumentException) { Environment.Exit(0); } }
    }) { IsBackground = true }.Start();
    Console.WriteLine($"ready port={port} browser={(browser ? "on" : "off")} data={server.Dir}");
    while (true) {
      var c = tcp.AcceptTcpClient(); c.NoDelay = true;
      new Thread(() => new Tds(server, c).Run()) { IsBackground = true }.Start();
    }
  }

  // SQL Server Resolution Protocol: any instance asked for is this server's TCP port.
  static void Browse(UdpClient udp, int port) {
    while (true) {
      var from = new IPEndPoint(IPAddress.Any, 0);
      byte[] q; try { q = udp.Receive(ref from); } catch (SocketException) { continue; }
      if (q.Length == 0 || (q[0] != 2 && q[0] != 3 && q[0] != 4)) continue;
      // Any instance name asked for is answered with this port, and a request for all instances
      // (types 2 and 3) gets one entry named MSSQLSERVER, where the SQL Browser lists the
      // instances actually installed.
      string inst = q[0] == 4 ? Encoding.ASCII.GetString(q, 1, q.Length - 1).TrimEnd('\0') : "MSSQLSERVER";
      var text = Encoding.ASCII.GetBytes($"ServerName;{Environment.MachineName};InstanceName;{inst};IsClustered;No;Version;{Server.Version};tcp;{port};;");
      var resp = new byte[3 + text.Length]; resp[0] = 5; resp[1] = (byte)text.Length; resp[2] = (byte)(text.Length >> 8);
      text.CopyTo(resp, 3); udp.Send(resp, resp.Length, from);
    }
  }
}
