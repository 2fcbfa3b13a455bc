// Stand-in for the maker's web services (SAM posting, CRM issues, licence, support status, websync/upgrader, product notice), written from the callers; 127.0.0.1 only, never forwards.
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using System.Xml;

/// <summary>
/// An HTTP/1.1 server that listens on loopback only, on the ports given by --port and --also,
/// serves one request per connection on a pool thread, keeps everything it receives under the
/// --data folder, and exits once the --parent process has ended. Read parses the request line, the
/// headers and a body sent either with a length or in chunks. Handle then routes by path to
/// handlers that store support records, per-identity JSON, licence and notice logs, and one websync
/// account per token, with every file write serialized by the single Gate lock. Each account's JSON
/// is loaded, changed by CloudOp and written back inside that lock, so baskets, upgrade locks and
/// data resets carry their states across requests. A committed upload is assembled from its parts
/// and checked against the MD5 given when the basket was opened, and the TOTS values in the
/// DB_BACKUP_INFO.csv files inside the zip become the account's sync timestamps.
/// </summary>
class Req {
  public string Method, Host, Path, Query = ""; public int TargetPort; public bool Proxied;
  public Dictionary<string, string> Headers = new(StringComparer.OrdinalIgnoreCase);
  public byte[] Body = [];
  public string H(string n) => Headers.TryGetValue(n, out var v) ? v.Trim() : "";
  public string Text => Encoding.UTF8.GetString(Body);
}
record Resp(int Code, string Type, string Body);

static class Program {
  static string State; static readonly object Gate = new(); static readonly HashSet<int> Ports = [];
  const RegexOptions I = RegexOptions.IgnoreCase;

  static int Main(string[] args) {
    var ports = new List<int>(); string data = null; int parent = 0;
    for (int i = 0; i < args.Length; i++) {
      if (args[i] == "--port" && i + 1 < args.Length) ports.Insert(0, int.Parse(args[++i]));
      else if (args[i] == "--also" && i + 1 < args.Length) ports.Add(int.Parse(args[++i]));
      else if (args[i] == "--data" && i + 1 < args.Length) data = args[++i];
      else if (args[i] == "--parent" && i + 1 < args.Length) parent = int.Parse(args[++i]);
      else { data = null; break; }
    }
    if (data == null || ports.Count == 0) { Console.Error.WriteLine("usage: WebServer --port <n|0> --data <state folder> [--also 8778] [--parent pid]"); return 2; }
    State = Path.GetFullPath(data); Directory.CreateDirectory(State);
    var ls = ports.Select(p => new TcpListener(IPAddress.Loopback, p)).ToList();
    foreach (var l in ls) { l.Start(); Ports.Add(((IPEndPoint)l.LocalEndpoint).Port); }
    Console.WriteLine("listening " + string.Join(" ", ls.Select(l => "http://127.0.0.1:" + ((IPEndPoint)l.LocalEndpoint).Port)));
    Console.Out.Flush();
    foreach (var l in ls) new Thread(() => { while (true) { var c = l.AcceptTcpClient(); ThreadPool.QueueUserWorkItem(_ => Serve(c)); } }) { IsBackground = true }.Start();
    while (parent == 0 || ProcessAlive(parent)) Thread.Sleep(1000); // ends with the process that started it
    return 0;
  }

  static bool ProcessAlive(int pid) {
    try { return !System.Diagnostics.Process.GetProcessById(pid).HasExited; } catch (ArgumentException) { return false; }
  }

  // ---------- HTTP/1.1 (one request per connection) ----------
  static void Serve(TcpClient c) {
    using (c) try {
      var s = c.GetStream(); s.ReadTimeout = 60000;
      var r = Read(s); if (r == null) return;
      Resp res; try { res = Handle(r); } catch (Exception e) { res = Json(500, Msg(e.GetType().Name + ": " + e.Message)); }
      lock (Gate) File.AppendAllText(Path.Combine(State, "requests.log"), $"{DateTime.Now:yyyy-MM-dd HH:mm:ss}\t{r.Method}\t{r.Host}:{r.TargetPort}{r.Path}{(r.Query == "" ? "" : "?" + r.Query)}\t{res.Code}\n");
      var body = Encoding.UTF8.GetBytes(res.Body);
      var head = $"HTTP/1.1 {res.Code} {Reason(res.Code)}\r\nContent-Type: {res.Type}; charset=utf-8\r\nContent-Length: {body.Length}\r\nConnection: close\r\n\r\n";
      s.Write(Encoding.ASCII.GetBytes(head)); s.Write(body); s.Flush();
    } catch (IOException) { } catch (SocketException) { }
  }
  static string Reason(int c) => c switch { 200 => "OK", 400 => "Bad Request", 403 => "Forbidden", 404 => "Not Found", 409 => "Conflict", 422 => "Unprocessable Entity", 502 => "Bad Gateway", 503 => "Service Unavailable", _ => "Error" };

  class Src(byte[] pre, Stream s) {
    int pos;
    public int Byte() { if (pos < pre.Length) return pre[pos++]; return s.ReadByte(); }
    public byte[] Take(long n) { var b = new byte[n]; for (long i = 0; i < n; i++) { int x = Byte(); if (x < 0) throw new IOException("body cut short"); b[i] = (byte)x; } return b; }
    public string Line() { var sb = new StringBuilder(); int x; while ((x = Byte()) >= 0 && x != '\n') if (x != '\r') sb.Append((char)x); return sb.ToString(); }
  }

  static Req Read(NetworkStream s) {
    var ms = new MemoryStream(); var tmp = new byte[16384]; int end;
    while ((end = Find(ms.GetBuffer(), (int)ms.Length, "\r\n\r\n"u8.ToArray(), 0)) < 0) {
      int n = s.Read(tmp, 0, tmp.Length); if (n <= 0) return null; ms.Write(tmp, 0, n);
      if (ms.Length > 1 << 20) return null;
    }
    var lines = Encoding.Latin1.GetString(ms.GetBuffer(), 0, end).Split("\r\n");
    var first = lines[0].Split(' ');
    var r = new Req { Method = first[0].ToUpperInvariant() };
    foreach (var l in lines.Skip(1)) { int k = l.IndexOf(':'); if (k > 0) r.Headers[l[..k].Trim()] = l[(k + 1)..].Trim(); }
    string target = first.Length > 1 ? first[1] : "/";
    if (target.StartsWith("http://", StringComparison.OrdinalIgnoreCase) && Uri.TryCreate(target, UriKind.Absolute, out var u)) {
      r.Proxied = true; r.Host = u.Host.ToLowerInvariant(); r.TargetPort = u.Port; target = u.PathAndQuery;
    } else {
      var h = r.H("Host"); int k = h.LastIndexOf(':');
      r.Host = (k > 0 ? h[..k] : h).ToLowerInvariant(); r.TargetPort = k > 0 && int.TryParse(h[(k + 1)..], out var p) ? p : ((IPEndPoint)s.Socket.LocalEndPoint).Port;
    }
    int q = target.IndexOf('?'); r.Path = q < 0 ? target : target[..q]; if (q >= 0) r.Query = target[(q + 1)..];
    if (r.H("Expect").Equals("100-continue", StringComparison.OrdinalIgnoreCase)) s.Write("HTTP/1.1 100 Continue\r\n\r\n"u8);
    var src = new Src(ms.GetBuffer()[(end + 4)..(int)ms.Length], s);
    if (r.H("Transfer-Encoding").Contains("chunked", StringComparison.OrdinalIgnoreCase)) {
      var body = new MemoryStream();
      while (true) {
        var size = Convert.ToInt64(src.Line().Split(';')[0].Trim(), 16);
        if (size == 0) { while (src.Line() != "") { } break; }
        body.Write(src.Take(size)); src.Line();
      }
      r.Body = body.ToArray();
    } else if (long.TryParse(r.H("Content-Length"), out var len) && len > 0) r.Body = src.Take(len);
    return r;
  }

  static int Find(byte[] hay, int len, byte[] needle, int from) {
    for (int i = from; i <= len - needle.Length; i++) { int j = 0; while (j < needle.Length && hay[i + j] == needle[j]) j++; if (j == needle.Length) return i; }
    return -1;
  }

  static List<(string Name, string File, byte[] Data)> Multipart(byte[] body, string contentType) {
    var res = new List<(string, string, byte[])>();
    var m = Regex.Match(contentType, "boundary=\"?([^\";]+)\"?", I); if (!m.Success) return res;
    var delim = Encoding.ASCII.GetBytes("--" + m.Groups[1].Value);
    int at = Find(body, body.Length, delim, 0);
    while (at >= 0) {
      int start = at + delim.Length;
      if (start + 1 < body.Length && body[start] == '-' && body[start + 1] == '-') break;
      int next = Find(body, body.Length, delim, start); if (next < 0) break;
      int he = Find(body, next, "\r\n\r\n"u8.ToArray(), start);
      if (he > 0) {
        var head = Encoding.UTF8.GetString(body, start, he - start);
        int dataEnd = next - 2 >= he + 4 ? next - 2 : he + 4;
        var name = Regex.Match(head, "\\bname=\"?([^\";\\r\\n]+)\"?", I).Groups[1].Value;
        var file = Regex.Match(head, "filename=\"?([^\";\\r\\n]*)\"?", I);
        res.Add((name, file.Success ? file.Groups[1].Value : null, body[(he + 4)..dataEnd]));
      }
      at = next;
    }
    return res;
  }

  static Dictionary<string, string> Form(string s) {
    var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    foreach (var kv in s.Split('&', StringSplitOptions.RemoveEmptyEntries)) { int k = kv.IndexOf('='); d[WebUtility.UrlDecode(k < 0 ? kv : kv[..k])] = k < 0 ? "" : WebUtility.UrlDecode(kv[(k + 1)..]); }
    return d;
  }

  static Resp Json(int code, JsonNode n) => new(code, "application/json", n.ToJsonString());
  static JsonObject Msg(string m) => new() { ["message"] = m };
  static Resp Xml(string x) => new(200, "text/xml", "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + x);
  static string E(string s) => System.Security.SecurityElement.Escape(s ?? "");
  static string Md5(byte[] b) => Convert.ToHexString(MD5.HashData(b)).ToLowerInvariant();
  static string Dir(params string[] p) { var d = Path.Combine([State, .. p]); Directory.CreateDirectory(d); return d; }
  static string Safe(string s) => Regex.Replace(s ?? "", "[^A-Za-z0-9_.-]", "_");
  static string Now => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

  // ---------- routing ----------
  static Resp Handle(Req r) {
    if (r.Method == "CONNECT") return new(502, "text/plain", "https is not served: choose a GFTSERVER that selects the plain-http hosts");
    if (r.Proxied) {
      bool maker = Regex.IsMatch(r.Host, @"\.(qa|preprod)-portal\.example$", I);
      bool self = (r.Host is "localhost" or "127.0.0.1") && (Ports.Contains(r.TargetPort) || r.TargetPort == 8778);
      if (!maker && !self) return new(502, "text/plain", "the stand-in forwards nowhere; it answers only the maker's plain-http hosts: " + r.Host);
    }
    var p = r.Path.ToLowerInvariant();
    if (p == "/" && r.Method == "POST") return Notice(r);
    if (p.EndsWith("/sam_posting.php")) return SamPosting(r);
    if (p.EndsWith("/license_module/post_product_issues.php")) return Issue(r);
    if (p.EndsWith("/post_customer_environment_data.php")) return Customer(r, "environment");
    if (p.EndsWith("/precheck_status_update.php")) return Customer(r, "precheck");
    if (Regex.IsMatch(p, "licen[cs]|activat|provision")) return Licence(r, p.EndsWith("/license_automation.php"));
    if (p == "/_admin/support_status") return SetSupport(r);
    if (p.Contains("support_status")) return GetSupport();
    if (Regex.IsMatch(p, "^/(websync|upgrader|restore)/")) return Cloud(r);
    if (p == "/" && r.Method == "GET") return new(200, "text/plain", "maker web services stand-in on " + r.Host);
    return Json(404, Msg("no such endpoint: " + r.Path));
  }

  // ---------- SAM support records: support/<SUPPORT_ID>/post-<k>.(xml|json) [+ post-<k>-<attachment>] ----------
  static Resp PosRes(bool ok, string idOrError) => Xml(ok
    ? $"<POST_POS_RES><STATUS>SUCCESS</STATUS><SUPPORT_ID>{E(idOrError)}</SUPPORT_ID></POST_POS_RES>"
    : $"<POST_POS_RES><STATUS>FAILURE</STATUS><SUPPORT_ID></SUPPORT_ID><ERROR_MESSAGE>{E(idOrError)}</ERROR_MESSAGE></POST_POS_RES>");

  static Resp Keep(string meta, string ext, string complaintId, List<(string Name, byte[] Data)> files) {
    lock (Gate) {
      var root = Dir("support"); int id;
      if (!string.IsNullOrWhiteSpace(complaintId)) {
        if (!int.TryParse(complaintId.Trim(), out id) || !Directory.Exists(Path.Combine(root, id.ToString())))
          return PosRes(false, "complaint_id " + complaintId.Trim() + " names no support record");
      } else id = Directory.GetDirectories(root).Select(d => int.TryParse(Path.GetFileName(d), out var n) ? n : 0).DefaultIfEmpty(0).Max() + 1;
      var dir = Dir("support", id.ToString());
      int k = Directory.GetFiles(dir).Count(f => Regex.IsMatch(Path.GetFileName(f), @"^post-\d+\.(xml|json)$")) + 1;
      File.WriteAllText(Path.Combine(dir, $"post-{k}.{ext}"), meta);
      foreach (var f in files) File.WriteAllBytes(Path.Combine(dir, $"post-{k}-{Safe(Path.GetFileName(f.Name.Replace('\\', '/')))}"), f.Data);
      return PosRes(true, id.ToString());
    }
  }

  static Resp SamPosting(Req r) {
    var meta = r.Headers.TryGetValue("meta_data", out var hv) ? Encoding.UTF8.GetString(Encoding.Latin1.GetBytes(hv)) : "";
    var files = new List<(string, byte[])>();
    if (r.H("Content-Type").StartsWith("multipart/", StringComparison.OrdinalIgnoreCase)) {
      foreach (var part in Multipart(r.Body, r.H("Content-Type")))
        if (part.File != null) files.Add((part.File == "" ? "attachment" : part.File, part.Data));
        else if (part.Name == "meta_data" && meta.Trim() == "") meta = Encoding.UTF8.GetString(part.Data);
    } else if (meta.Trim() == "") meta = r.Text;
    meta = meta.Trim();
    if (meta == "") return PosRes(false, "no meta data: neither a meta_data header nor a body");
    string complaint = null, ext;
    try {
      if (meta.StartsWith('<')) {
        var x = new XmlDocument { XmlResolver = null }; x.LoadXml(meta);
        complaint = x.SelectSingleNode("//complaint_id")?.InnerText; ext = "xml";
      } else if (meta.StartsWith('{') || meta.StartsWith('[')) {
        complaint = (JsonNode.Parse(meta) as JsonObject)?["complaint_id"]?.ToString(); ext = "json";
      } else return PosRes(false, "meta data is neither XML nor JSON");
    } catch (Exception e) when (e is XmlException || e is System.Text.Json.JsonException) { return PosRes(false, "malformed meta data: " + e.Message); }
    return Keep(meta, ext, complaint, files);
  }

  // arg1=<POST_POS_ISSUE>..</POST_POS_ISSUE>; fields are cut out by their tags.
  static Resp Issue(Req r) {
    var t = r.Text;
    if (t.StartsWith("arg1=")) t = t[5..];
    int a = t.IndexOf("<POST_POS_ISSUE>"), b = t.LastIndexOf("</POST_POS_ISSUE>");
    if (a < 0 || b < a) return PosRes(false, "arg1 holds no <POST_POS_ISSUE> element");
    var issue = t[a..(b + "</POST_POS_ISSUE>".Length)];
    string F(string tag) { int i = issue.IndexOf("<" + tag + ">"), j = issue.LastIndexOf("</" + tag + ">"); return i < 0 || j < i ? "" : issue[(i + tag.Length + 2)..j]; }
    foreach (var tag in new[] { "idendity", "eidendity", "customer_id", "complaint_code", "description" })
      if (F(tag).Trim() == "") return PosRes(false, tag + " is missing or empty");
    if (!Md5(Encoding.ASCII.GetBytes(F("idendity"))).Equals(F("eidendity").Trim(), StringComparison.OrdinalIgnoreCase))
      return PosRes(false, "eidendity is not the MD5 of idendity");
    return Keep(issue, "xml", F("complaint_id"), []);
  }

  // JSON about one installation, merged into <folder>/<identity>.json
  static Resp Customer(Req r, string folder) {
    JsonObject j = null; try { j = JsonNode.Parse(r.Text) as JsonObject; } catch (System.Text.Json.JsonException) { }
    if (j == null) return Json(200, new JsonObject { ["status"] = "failure", ["message"] = "body is not a JSON object" });
    string P(string n) => j.FirstOrDefault(kv => kv.Key.Equals(n, StringComparison.OrdinalIgnoreCase)).Value?.ToString() ?? "";
    string id = P("identity"), eid = P("eidentity");
    if (id == "") return Json(200, new JsonObject { ["status"] = "failure", ["message"] = "identity missing" });
    if (!Md5(Encoding.ASCII.GetBytes(id)).Equals(eid, StringComparison.OrdinalIgnoreCase))
      return Json(200, new JsonObject { ["status"] = "failure", ["message"] = "eidentity is not the MD5 of identity" });
    lock (Gate) {
      var f = Path.Combine(Dir(folder), Safe(id) + ".json");
      var rec = File.Exists(f) ? JsonNode.Parse(File.ReadAllText(f)).AsObject() : new JsonObject { ["identity"] = id };
      foreach (var kv in j.ToList()) if (!kv.Key.Equals("identity", StringComparison.OrdinalIgnoreCase) && !kv.Key.Equals("eidentity", StringComparison.OrdinalIgnoreCase)) rec[kv.Key] = kv.Value?.DeepClone();
      rec["received"] = Now;
      File.WriteAllText(f, rec.ToJsonString());
    }
    return Json(200, new JsonObject { ["status"] = "success", ["message"] = folder + " data stored" });
  }

  // The licence server refuses this installation, always; requests are kept in licence/requests.log.
  static Resp Licence(Req r, bool versionCheck) {
    lock (Gate) File.AppendAllText(Path.Combine(Dir("licence"), "requests.log"), $"{Now}\t{r.Method}\t{r.Path}?{r.Query}\t{r.Body.Length} bytes\n");
    const string why = "this installation is not licensed";
    return versionCheck
      ? Xml($"<LICENSE_RESPONSE><STATUS>0</STATUS><LATEST_VERSION></LATEST_VERSION><RELEASE_NOTES></RELEASE_NOTES><DOWNLOAD_LINK></DOWNLOAD_LINK><DESCRIPTION>{why}</DESCRIPTION></LICENSE_RESPONSE>")
      : Json(200, new JsonObject { ["status"] = "FAILURE", ["message"] = "Activation refused: " + why });
  }

  // ---------- support status (set by POST /_admin/support_status, served as ajax-response XML) ----------
  static Resp SetSupport(Req r) {
    if (r.Method != "POST") return Json(400, Msg("POST signal, reason, remarks"));
    var f = r.Text.TrimStart().StartsWith('{')
      ? JsonNode.Parse(r.Text).AsObject().ToDictionary(kv => kv.Key, kv => kv.Value?.ToString() ?? "", StringComparer.OrdinalIgnoreCase)
      : Form(r.Text);
    if (!f.TryGetValue("signal", out var sig) || !int.TryParse(sig, out var n) || n < 0) return Json(400, Msg("signal must be a number 0-5 (100 = offline)"));
    var o = new JsonObject { ["signal"] = n, ["reason"] = f.GetValueOrDefault("reason", ""), ["remarks"] = f.GetValueOrDefault("remarks", "") };
    lock (Gate) File.WriteAllText(Path.Combine(State, "support_status.json"), o.ToJsonString());
    return Json(200, o);
  }
  static Resp GetSupport() {
    var f = Path.Combine(State, "support_status.json");
    if (!File.Exists(f)) return new(503, "text/plain", "no support status has been set");
    var o = JsonNode.Parse(File.ReadAllText(f));
    return Xml($"<ajax-response><response><item><signal>{o["signal"]}</signal><reason>{E((string)o["reason"])}</reason><remarks>{E((string)o["remarks"])}</remarks></item></response></ajax-response>");
  }

  // ---------- the product's main window (http://localhost:8778): takes sync_success / sync_failed ----------
  static Resp Notice(Req r) {
    var t = r.Text.Trim();
    if (t != "sync_success" && t != "sync_failed") return new(400, "text/plain", "expected sync_success or sync_failed");
    lock (Gate) File.AppendAllText(Path.Combine(State, "notices.log"), $"{Now}\t{t}\n");
    return new(200, "text/plain", "OK");
  }

  // ---------- websync / upgrader / restore: one account per API token, websync/<hash>/account.json ----------
  static Resp Cloud(Req r) {
    var tok = r.H("X-User-Authentication-Token");
    if (tok == "") return Json(403, Msg("X-User-Authentication-Token missing"));
    var key = Md5(Encoding.UTF8.GetBytes(tok))[..16];
    lock (Gate) {
      var f = Path.Combine(Dir("websync", key), "account.json");
      var acc = File.Exists(f) ? JsonNode.Parse(File.ReadAllText(f)).AsObject()
        : new JsonObject { ["nextId"] = 1, ["syncTS"] = new JsonObject(), ["baskets"] = new JsonObject() };
      var res = CloudOp(r, acc, key);
      File.WriteAllText(f, acc.ToJsonString(new() { WriteIndented = true }));
      return res;
    }
  }

  static int NewId(JsonObject acc) { int id = (int)acc["nextId"]; acc["nextId"] = id + 1; return id; }
  static string S(JsonNode n) => n?.ToString() ?? "";
  static bool Suspended(JsonObject acc) => S(acc["lock"]?["status"]) == "ACQUIRED";
  static bool OpenSync(JsonObject acc) => acc["baskets"].AsObject().Any(b => S(b.Value["kind"]) == "sync" && S(b.Value["status"]) == "OPEN");

  static Resp CloudOp(Req r, JsonObject acc, string key) {
    string M = r.Method, P = r.Path; var q = Form(r.Query);
    if (P == "/websync/sync_status" && M == "GET") {
      if (q.ContainsKey("version")) acc["version"] = q["version"];
      var ts = new JsonArray();
      foreach (var kv in acc["syncTS"].AsObject()) ts.Add(new JsonObject { ["name"] = kv.Key, ["ts"] = long.TryParse(S(kv.Value), out var l) ? l : S(kv.Value) });
      var l0 = acc["lock"];
      return Json(200, new JsonObject {
        ["currentStatus"] = Suspended(acc)
          ? new JsonObject { ["status"] = "S", ["message"] = $"cloud suspended for the upgrade {S(l0["from"])} to {S(l0["to"])}" }
          : new JsonObject { ["status"] = "C", ["message"] = acc["lastSuccessfulSyncTimestamp"] == null ? "no data synced yet" : "last sync " + S(acc["lastSuccessfulSyncTimestamp"]) },
        ["syncTS"] = ts, ["rowCountRequired"] = ts.Count == 0 });
    }
    if (P == "/websync/sync/last" && M == "GET")
      return acc["lastSuccessfulSyncTimestamp"] == null ? Json(404, Msg("no successful sync yet"))
        : Json(200, new JsonObject { ["lastSuccessfulSyncTimestamp"] = S(acc["lastSuccessfulSyncTimestamp"]) });

    var m = Regex.Match(P, "^/(websync/chunked_uploads|websync/data-reset|upgrader|restore)/user/([^/]+)/product/([^/]+)(/.*)?$");
    if (!m.Success) return Json(404, Msg("no such endpoint: " + P));
    string svc = m.Groups[1].Value, cust = m.Groups[2].Value, prod = m.Groups[3].Value.ToLowerInvariant(), rest = m.Groups[4].Value;
    if (acc["customer"] != null && (S(acc["customer"]) != cust || S(acc["product"]) != prod))
      return Json(403, Msg("the token belongs to another customer or product"));
    acc["customer"] = cust; acc["product"] = prod;
    var form = Form(r.H("Content-Type").StartsWith("application/x-www-form-urlencoded", StringComparison.OrdinalIgnoreCase) ? r.Text : "");
    var lk = acc["lock"]?.AsObject();
    Match x;

    if (svc == "websync/chunked_uploads") {
      if (rest == "" && M == "POST") {
        if (Suspended(acc)) return Json(409, Msg("cloud is suspended for an upgrade; no sync upload now"));
        foreach (var b in acc["baskets"].AsObject()) if (S(b.Value["kind"]) == "sync" && S(b.Value["status"]) == "OPEN") b.Value["status"] = "ABANDONED";
        return NewBasket(acc, "sync", form, null);
      }
      if ((x = Regex.Match(rest, @"^/basket/(\d+)/part/(\d+)$")).Success && M == "POST") return Part(r, acc, key, x.Groups[1].Value, int.Parse(x.Groups[2].Value), q);
      if ((x = Regex.Match(rest, @"^/basket/(\d+)$")).Success && M == "PUT") return Commit(acc, key, x.Groups[1].Value);
    }
    if (svc == "upgrader") {
      if (rest == "/lock" && M == "POST") {
        if (lk != null && S(lk["status"]) is "PENDING" or "ACQUIRED") return Json(409, Msg($"lock {S(lk["id"])} is still {S(lk["status"])}"));
        if (string.IsNullOrWhiteSpace(form.GetValueOrDefault("from")) || string.IsNullOrWhiteSpace(form.GetValueOrDefault("to"))) return Json(400, Msg("from and to are required"));
        acc["lock"] = lk = new JsonObject { ["id"] = NewId(acc), ["from"] = form["from"], ["to"] = form["to"], ["status"] = "PENDING", ["patch"] = "" };
        return Json(200, new JsonObject { ["id"] = lk["id"].DeepClone(), ["status"] = "PENDING" });
      }
      if ((x = Regex.Match(rest, @"^/lock/(\d+)$")).Success && M is "GET" or "DELETE") {
        if (lk == null || S(lk["id"]) != x.Groups[1].Value) return Json(404, Msg("no lock " + x.Groups[1].Value));
        if (M == "DELETE") { if (S(lk["status"]) is "PENDING" or "ACQUIRED") lk["status"] = "RELEASED"; }
        else if (S(lk["status"]) == "PENDING" && !OpenSync(acc)) lk["status"] = "ACQUIRED";
        return Json(200, new JsonObject { ["id"] = lk["id"].DeepClone(), ["status"] = S(lk["status"]) });
      }
      if (rest == "/patch" && M == "GET") {
        if (lk == null) return Json(404, Msg("no upgrade lock"));
        var st = S(lk["status"]) switch { "PENDING" => "PENDING", "ACQUIRED" => S(lk["patch"]) == "" ? "LOCK_ACQUIRED" : "DATA_PENDING", var o => o };
        return Json(200, new JsonObject { ["status"] = st, ["from"] = S(lk["from"]), ["to"] = S(lk["to"]) });
      }
      bool held = lk != null && S(lk["status"]) == "ACQUIRED";
      if (rest == "" && M == "PUT") {
        if (!held || S(lk["from"]) != form.GetValueOrDefault("from") || S(lk["to"]) != form.GetValueOrDefault("to")) return Json(400, Msg("no acquired lock for this from/to"));
        lk["patch"] = "STARTED";
        return Json(200, new JsonObject { ["status"] = "DATA_PENDING" });
      }
      if (rest == "/patch" && M == "POST") {
        if (!held || S(lk["from"]) != q.GetValueOrDefault("from") || S(lk["to"]) != q.GetValueOrDefault("to")) return Json(400, Msg("no acquired lock for this from/to"));
        return NewBasket(acc, "patch", form, lk);
      }
      if ((x = Regex.Match(rest, @"^/patch/(\d+)/part/(\d+)$")).Success && M == "POST") return Part(r, acc, key, x.Groups[1].Value, int.Parse(x.Groups[2].Value), q);
      if ((x = Regex.Match(rest, @"^/patch/(\d+)$")).Success && M == "PUT") return Commit(acc, key, x.Groups[1].Value);
    }
    if (svc == "websync/data-reset") {
      var rs = acc["reset"]?.AsObject();
      if (rest == "/lock" && M == "POST") {
        if (rs != null && S(rs["status"]) == "PENDING") return Json(409, Msg($"data reset {S(rs["id"])} is still pending"));
        string type; try { type = S(JsonNode.Parse(r.Text)?["dataResetType"]); } catch (System.Text.Json.JsonException) { type = ""; }
        if (type == "") return Json(400, Msg("JSON body with dataResetType required"));
        acc["reset"] = rs = new JsonObject { ["id"] = NewId(acc), ["dataResetType"] = type, ["version"] = q.GetValueOrDefault("version", ""), ["status"] = "PENDING" };
        return Json(200, new JsonObject { ["id"] = rs["id"].DeepClone(), ["status"] = "PENDING" });
      }
      if (rest == "" && M == "PUT") {
        if (rs == null || S(rs["status"]) != "PENDING") return Json(400, Msg("no pending data-reset lock"));
        acc["syncTS"] = new JsonObject(); acc.Remove("lastSuccessfulSyncTimestamp");
        rs["status"] = "COMPLETED"; rs["done"] = Now;
        return Json(200, new JsonObject { ["status"] = "COMPLETED", ["message"] = "cloud data of " + cust + " cleared" });
      }
      if (rest == "/status" && M == "GET")
        return rs == null ? Json(404, Msg("no data reset")) : Json(200, new JsonObject { ["id"] = rs["id"].DeepClone(), ["status"] = S(rs["status"]) });
      if ((x = Regex.Match(rest, @"^/lock/(\d+)$")).Success && M == "DELETE") {
        if (rs == null || S(rs["id"]) != x.Groups[1].Value) return Json(404, Msg("no data-reset lock " + x.Groups[1].Value));
        acc.Remove("reset");
        return Json(200, Msg("data-reset lock " + x.Groups[1].Value + " deleted"));
      }
    }
    if (svc == "restore" && (x = Regex.Match(rest, @"^/request/(\d+)/complete$")).Success && M == "PUT") {
      JsonObject j; try { j = JsonNode.Parse(r.Text) as JsonObject; } catch (System.Text.Json.JsonException) { j = null; }
      if (j?["dbSyncTs"] is not JsonArray dbs || dbs.Count == 0) return Json(400, Msg("dbSyncTs required"));
      foreach (var d in dbs) { if (S(d?["dbName"]) == "") return Json(400, Msg("dbName required")); acc["syncTS"][S(d["dbName"])] = S(d["toTs"]); }
      acc["lastSuccessfulSyncTimestamp"] = S(j["syncTimestamp"]) == "" ? Now : S(j["syncTimestamp"]);
      (acc["restores"] ??= new JsonObject())[x.Groups[1].Value] = j.DeepClone();
      return Json(200, new JsonObject { ["status"] = "COMPLETED", ["request"] = int.Parse(x.Groups[1].Value) });
    }
    return Json(404, Msg($"no such endpoint: {M} {P}"));
  }

  static Resp NewBasket(JsonObject acc, string kind, Dictionary<string, string> form, JsonObject lk) {
    if (!int.TryParse(form.GetValueOrDefault("num_parts"), out var n) || n < (kind == "sync" ? 1 : 0)) return Json(400, Msg("num_parts must be a number of parts"));
    var md5 = form.GetValueOrDefault("md5", "").ToLowerInvariant();
    if (n > 0 && !Regex.IsMatch(md5, "^[0-9a-f]{32}$")) return Json(400, Msg("md5 of the whole file required"));
    int id = NewId(acc);
    acc["baskets"][id.ToString()] = new JsonObject { ["kind"] = kind, ["md5"] = md5, ["file_name"] = form.GetValueOrDefault("file_name", ""), ["num_parts"] = n,
      ["status"] = "OPEN", ["parts"] = new JsonObject(), ["created"] = Now, ["lock"] = lk?["id"]?.DeepClone() };
    return Json(200, new JsonObject { ["id"] = id, ["status"] = "OPEN" });
  }

  static Resp Part(Req r, JsonObject acc, string key, string id, int n, Dictionary<string, string> q) {
    var b = acc["baskets"][id];
    if (b == null || S(b["status"]) != "OPEN") return Json(404, Msg("no open basket " + id));
    if (n < 1 || n > (int)b["num_parts"]) return Json(400, Msg($"part {n} outside 1..{b["num_parts"]}"));
    var file = Multipart(r.Body, r.H("Content-Type")).FirstOrDefault(p => p.File != null && p.Name == "file");
    if (file.Data == null) return Json(400, Msg("multipart field \"file\" missing"));
    var md5 = Md5(file.Data);
    if (!md5.Equals(q.GetValueOrDefault("md5", ""), StringComparison.OrdinalIgnoreCase)) return Json(400, Msg($"md5 of part {n} is {md5}, not {q.GetValueOrDefault("md5", "")}"));
    File.WriteAllBytes(Path.Combine(Dir("websync", key, "baskets", id), $"part-{n:00000}"), file.Data);
    b["parts"][n.ToString()] = new JsonObject { ["md5"] = md5, ["file_name"] = q.GetValueOrDefault("file_name", file.File), ["bytes"] = file.Data.Length };
    return Json(200, Msg($"part {n} of {b["num_parts"]} received"));
  }

  static Resp Commit(JsonObject acc, string key, string id) {
    var b = acc["baskets"][id]?.AsObject();
    if (b == null || S(b["status"]) != "OPEN") return Json(404, Msg("no open basket " + id));
    int n = (int)b["num_parts"];
    var missing = Enumerable.Range(1, n).Where(i => b["parts"][i.ToString()] == null).ToList();
    if (missing.Count > 0) return Json(400, Msg("parts missing: " + string.Join(",", missing)));
    var tots = new Dictionary<string, string>();
    if (n > 0) {
      var path = Path.Combine(Dir("websync", key, "committed"), id + "-" + Safe(S(b["file_name"])));
      using (var o = File.Create(path)) for (int i = 1; i <= n; i++) o.Write(File.ReadAllBytes(Path.Combine(Dir("websync", key, "baskets", id), $"part-{i:00000}")));
      var md5 = Md5(File.ReadAllBytes(path));
      if (md5 != S(b["md5"])) { File.Delete(path); return Json(400, Msg($"assembled file has md5 {md5}, the basket was opened for {b["md5"]}")); }
      try { tots = Tots(path); } catch (Exception e) when (e is InvalidDataException || e is IOException) { return Json(422, Msg("upload not usable: " + e.Message)); }
      b["committedFile"] = Path.GetRelativePath(State, path);
    }
    foreach (var kv in tots) acc["syncTS"][kv.Key] = kv.Value;
    b["status"] = "COMMITTED"; b["committed"] = Now;
    if (S(b["kind"]) == "sync" || n > 0) acc["lastSuccessfulSyncTimestamp"] = Now;
    var lk = acc["lock"];
    if (S(b["kind"]) == "patch" && lk != null && S(lk["id"]) == S(b["lock"])) { lk["status"] = "COMPLETED"; lk["patch"] = "COMPLETED"; }
    return Json(200, new JsonObject { ["id"] = int.Parse(id), ["status"] = "COMMITTED", ["message"] = $"{n} parts committed, {tots.Count} database timestamps taken" });
  }

  // The upload is the zipped backup folder: <db>/DB_BACKUP_INFO.csv ('?' separated, quoted) holds the TOTS row of each database.
  static Dictionary<string, string> Tots(string zipPath) {
    var res = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    using var z = ZipFile.OpenRead(zipPath);
    foreach (var e in z.Entries) {
      var seg = e.FullName.Replace('\\', '/').Split('/', StringSplitOptions.RemoveEmptyEntries);
      if (seg.Length < 2 || !seg[^1].Equals("db_backup_info.csv", StringComparison.OrdinalIgnoreCase)) continue;
      using var rd = new StreamReader(e.Open());
      for (string line; (line = rd.ReadLine()) != null;) {
        var f = line.Split('?').Select(v => v.Trim().Trim('"')).ToArray();
        int i = Array.FindIndex(f, v => v.Equals("TOTS", StringComparison.OrdinalIgnoreCase));
        if (i >= 0 && i + 1 < f.Length) res[seg[^2]] = f[i + 1];
      }
    }
    if (res.Count == 0) throw new InvalidDataException("no <database>/DB_BACKUP_INFO.csv with a TOTS row in the zip");
    return res;
  }
}
