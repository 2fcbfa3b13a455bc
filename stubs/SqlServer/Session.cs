// Stand-in for SQL Server: the server's databases, and a session that runs batches, procedures and transactions on SQLite.
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

class Server {
  public static readonly string Name = Environment.MachineName;
  public const string Version = "15.0.2000.5";
  /// <summary>
  /// The version reported is fixed, and the text says Linux on any host.
  /// </summary>
  public static readonly string VersionText = $"Microsoft SQL Server 2019 (RTM) - {Version} (X64)\n\tSQL Server stand-in on SQLite {raw.sqlite3_libversion().utf8_to_string()}\n\tDeveloper Edition (64-bit) on Linux";
  public readonly string Dir;
  readonly object gate = new(); List<(string name, long id, string created, string path)> cache; string cacheKey;
  public Server(string dir, int port) {
    Dir = dir; Directory.CreateDirectory(dir);
    foreach (var n in new[] { "master", "msdb" }) if (!File.Exists(PathOf(n))) NewFile(PathOf(n));
    using (var c = new SqliteConnection($"Data Source={PathOf("msdb")};Pooling=False")) { c.Open(); Exec(c, MsdbTables); }
  }
  // msdb's backup history and suspect pages, as SQL Server keeps them.
  const string MsdbTables = "CREATE TABLE IF NOT EXISTS backupmediafamily (media_set_id INTEGER PRIMARY KEY AUTOINCREMENT, family_sequence_number int DEFAULT 1, physical_device_name nvarchar(260) COLLATE NOCASE);" +
    "CREATE TABLE IF NOT EXISTS backupset (backup_set_id INTEGER PRIMARY KEY AUTOINCREMENT, media_set_id int, name nvarchar(128) COLLATE NOCASE, database_name nvarchar(128) COLLATE NOCASE, type char(1), backup_start_date datetime, backup_finish_date datetime);" +
    "CREATE TABLE IF NOT EXISTS restorehistory (restore_history_id INTEGER PRIMARY KEY AUTOINCREMENT, restore_date datetime, destination_database_name nvarchar(128) COLLATE NOCASE, restore_type char(1), backup_set_id int);" +
    "CREATE TABLE IF NOT EXISTS suspect_pages (database_id int NOT NULL, file_id int NOT NULL, page_id bigint NOT NULL, event_type int NOT NULL, error_count int NOT NULL, last_update_date datetime NOT NULL)";
  // User access and state of each database, as ALTER DATABASE and RESTORE set them while the server runs.
  public readonly System.Collections.Concurrent.ConcurrentDictionary<string, (string access, string state)> Modes = new(StringComparer.OrdinalIgnoreCase);
  public (string access, string state) Mode(string db) => Modes.TryGetValue(db, out var m) ? m : ("MULTI_USER", "ONLINE");
  public string PathOf(string name) => Path.Combine(Dir, name.ToLowerInvariant() + ".sqlite");
  static void NewFile(string path) { using var c = new SqliteConnection($"Data Source={path};Pooling=False"); c.Open(); Exec(c, "PRAGMA journal_mode=WAL"); }
  static void Exec(SqliteConnection c, string sql, params object[] args) {
    using var cmd = c.CreateCommand(); cmd.CommandText = sql;
    for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i]);
    cmd.ExecuteNonQuery();
  }
  // The databases are the files of the folder; master's table __databases keeps their ids and the names as created.
  public List<(string name, long id, string created, string path)> Databases() {
    lock (gate) {
      var files = Directory.GetFiles(Dir, "*.sqlite").Select(Path.GetFileNameWithoutExtension).OrderBy(x => x).ToList();
      var key = string.Join("|", files); if (key == cacheKey) return cache;
      using var c = new SqliteConnection($"Data Source={PathOf("master")};Pooling=False;Default Timeout=30"); c.Open();
      Exec(c, "CREATE TABLE IF NOT EXISTS __databases (name TEXT PRIMARY KEY COLLATE NOCASE, id INTEGER, created TEXT)");
      Exec(c, $"DELETE FROM __databases WHERE lower(name) NOT IN ({string.Join(",", files.Select((f, i) => "@p" + i))})", files.ToArray());
      // Only master (1) and msdb (4) get fixed ids, and every other database gets at least 5, so
      // ids 2 and 3, which SQL Server gives tempdb and model, stay unused: neither database exists
      // here.
      foreach (var f in files)
        Exec(c, "INSERT OR IGNORE INTO __databases SELECT @p0, CASE lower(@p0) WHEN 'master' THEN 1 WHEN 'msdb' THEN 4 ELSE max(4, ifnull(max(id), 0)) + 1 END, @p1 FROM __databases",
          f, Values.Canon(File.GetLastWriteTime(PathOf(f))));
      using var cmd = c.CreateCommand(); cmd.CommandText = "SELECT name, id, created FROM __databases ORDER BY id";
      using var r = cmd.ExecuteReader(); var list = new List<(string, long, string, string)>();
      while (r.Read()) list.Add((r.GetString(0), r.GetInt64(1), r.GetString(2), PathOf(r.GetString(0))));
      cache = list; cacheKey = key; return list;
    }
  }
  public string FindDb(string name) => Databases().FirstOrDefault(d => d.name.Equals(name, StringComparison.OrdinalIgnoreCase)).name;
  public void Create(string name) {
    lock (gate) {
      if (name.Length == 0 || name.Length > 123 || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || name.StartsWith('.')) throw new SqlError(102, $"Incorrect syntax near '{name}'.");
      if (FindDb(name) != null) throw new SqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
      using (var c = new SqliteConnection($"Data Source={PathOf("master")};Pooling=False;Default Timeout=30")) {
        c.Open(); Exec(c, "INSERT INTO __databases SELECT @p0, max(4, ifnull(max(id), 0)) + 1, @p1 FROM __databases", name, Values.Canon(DateTime.Now));
      }
      NewFile(PathOf(name));
    }
  }
  public void Drop(string name) {
    lock (gate) {
      var n = FindDb(name);
      if (n == null || n.Equals("master", StringComparison.OrdinalIgnoreCase) || n.Equals("msdb", StringComparison.OrdinalIgnoreCase))
        throw new SqlError(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission.");
      SqliteConnection.ClearAllPools();
      foreach (var suffix in new[] { "", "-wal", "-shm" }) File.Delete(PathOf(n) + suffix);
    }
  }
  public static IEnumerable<string> SplitGo(string script) =>
    Regex.Split(script, @"^[ \t]*GO[ \t]*(?:--[^\n]*)?\r?$", RegexOptions.Multiline | RegexOptions.IgnoreCase).Where(b => b.Trim() != "");
}

class Ctx { public TdsWriter W; public Dictionary<string, Variable> Vars = new(); public int Kind = 0xFD; public long? Return; public bool Stop, Break; }
class Variable { public string Type; public object Value; }
class Arg { public string Name; public object Value, Result; public bool Output, Default; public SqlT Type; public string Target, Bound; }

partial class Session {
  public readonly Server Server; public string Db; public string LastError;
  SqliteConnection conn; readonly string loginDb; SqlError fnError;
  readonly HashSet<string> attached = new(); List<object[]> into;
  int trancount; static long tranIds; long tranId; bool nocount; long identity, rowcount;

  public Session(Server s, string db) { Server = s; loginDb = db; Open(db); }
  void Open(string db) {
    conn?.Dispose(); attached.Clear();
    conn = new SqliteConnection($"Data Source={Server.PathOf(db)};Mode=ReadWrite;Pooling=False;Default Timeout=30");
    conn.Open(); Values.Register(conn, this); Raw("PRAGMA foreign_keys=ON"); Db = db;
  }
  public void Close() { try { if (trancount > 0) Raw("ROLLBACK"); } catch (Exception) { } conn?.Dispose(); }
  public void Reset(TdsWriter w) {
    if (trancount > 0) { Raw("ROLLBACK"); trancount = 0; }
    nocount = false; var old = Db; Open(loginDb);
    if (old != Db) w.EnvChange(1, Db, old);
  }
  public object Guard(Func<object> f) { try { return f(); } catch (SqlError e) { fnError = e; throw; } }
  static string Q(string s) => Tok.Q(s);

  // ---- requests ----
  public void RunBatch(string sql, TdsWriter w) {
    LastError = null; var c = new Ctx { W = w };
    bool ok = Guarded(c, () => Exec(TSql.Parse(TSql.Tokens(sql)), c));
    w.Done(0xFD, ok ? 0 : 2, 0, 0);
  }
  public void RunRpc(TdsReader r, TdsWriter w) {
    LastError = null;
    while (r.More) {
      int nl = r.U16(); string name = nl == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "sp_prepexec") : Encoding.Unicode.GetString(r.Bytes(nl * 2));
      r.U16(); var args = new List<Arg>(); var c = new Ctx { W = w, Kind = 0xFF }; long ret = 0;
      bool ok = Guarded(c, () => {
        while (r.More && r.Peek != 0xFF && r.Peek != 0x80) {
          var n = r.BStr(); int st = r.U8(); var (t, v) = r.TypedValue();
          args.Add(new Arg { Name = n == "" ? null : n.ToLowerInvariant(), Target = n, Output = (st & 1) != 0, Type = t, Value = v });
        }
        ret = Call(name, args, c);
      });
      if (ok) { w.ReturnStatus((int)ret); for (int i = 0; i < args.Count; i++) if (args[i].Output) w.ReturnValue(i, args[i].Target, args[i].Type, args[i].Result); }
      if (!ok && r.More && r.Peek != 0xFF && r.Peek != 0x80) r.Pos = r.End; // parameters left unread after an error
      if (r.More) r.U8();
      w.Done(0xFE, (ok ? 0 : 2) | (r.More ? 1 : 0), 0xE0, 0);
    }
  }
  public void Transaction(TdsReader r, TdsWriter w) {
    var c = new Ctx { W = w };
    bool ok = Guarded(c, () => {
      int req = r.U16(); string Name() => Encoding.Unicode.GetString(r.Bytes(r.U8())); // SqlClient gives a transaction's name length in bytes
      if (req == 5) { r.U8(); Name(); Begin(c); }
      else if (req == 7 || req == 8) { Name(); int f = r.U8(); if (req == 7) Commit(c); else Rollback(c); if ((f & 1) != 0) { r.U8(); Name(); Begin(c); } }
      else throw Unsupported(req == 9 ? "SAVE TRANSACTION" : "distributed transaction");
    });
    w.Done(0xFD, ok ? 0 : 2, 0, 0);
  }

  bool Guarded(Ctx c, Action a) {
    try { a(); return true; }
    catch (Exception e) {
      var err = Map(e); c.W.Message(true, err.Number, err.Class, err.Message);
      LastError = $"Msg {err.Number}: {err.Message}"; AfterError(c); return false;
    }
  }
  void AfterError(Ctx c) {
    if (trancount == 0) return;
    if (raw.sqlite3_get_autocommit(conn.Handle) != 0) EndTran(c, 10);
  }
  static readonly bool Trace = Environment.GetEnvironmentVariable("SQLSTANDIN_TRACE") == "1";
  static SqlError Unsupported(string what) => new(40517, $"Keyword or statement option '{what}' is not supported in this version of SQL Server.");

  // ---- statements ----
  void Exec(Node n, Ctx c) {
    switch (n) {
      case Block b: foreach (var x in b.Body) { Exec(x, c); if (c.Stop || c.Break) return; } break;
      case IfNode f when f.Loop:
        for (int guard = 0; Cond(f.Cond, c); guard++) {
          // WHILE stops with an error after a million rounds, a limit SQL Server does not have.
          if (guard > 1_000_000) throw Unsupported("WHILE of more than a million rounds");
          Exec(f.Then, c); if (c.Break) { c.Break = false; break; } if (c.Stop) return;
        }
        break;
      case IfNode f: if (Cond(f.Cond, c)) Exec(f.Then, c); else if (f.Else != null) Exec(f.Else, c); break;
      case Stmt s: Statement(s.T, c); break;
    }
  }

  void Statement(List<Tok> t, Ctx c) {
    string w0 = t[0].T.ToLowerInvariant(), w1 = t.Count > 1 && t[1].K == K.Word ? t[1].T.ToLowerInvariant() : "";
    if (t[0].K != K.Word) throw new SqlError(102, $"Incorrect syntax near '{t[0].T}'.");
    string Arg(int i) => i < t.Count && (t[i].Name || t[i].K == K.Var) ? (t[i].K == K.Var ? Values.Text(Var(t[i].T, c)) : t[i].T) : throw new SqlError(102, $"Incorrect syntax near '{t[Math.Min(i, t.Count - 1)].T}'.");
    switch (w0) {
      case "use": Use(Arg(1), c); return;
      case "create" when w1 == "database": Server.Create(Arg(2)); return;
      case "create" when w1 == "table": CreateTable(t, c, false); return;
      case "create" or "alter" when w1 is "proc" or "procedure": CreateProc(t, w0 == "alter"); return;
      case "alter" when w1 == "database":
        if (Server.FindDb(Arg(2)) == null) throw new SqlError(911, $"Database '{Arg(2)}' does not exist. Make sure that the name is entered correctly.");
        if (t.Count < 4 || !t[3].Is("set")) throw Unsupported("ALTER DATABASE " + (t.Count > 3 ? t[3].T : "")); AlterDbSet(Server.FindDb(Arg(2)), t); return; // user access and state; other options do nothing
      case "alter" when w1 == "table": AlterTable(t, c); return;
      case "drop" when w1 == "database": foreach (var item in Split(t, 2, t.Count)) DropDb(item[0].T); return;
      case "backup": Backup(t, c); return;
      case "restore": Restore(t, c); return;
      case "dbcc": Dbcc(t, c); return;
      case "drop" when w1 is "table": {
        int i = 2; bool ifx = t.Count > 3 && t[2].Is("if") && t[3].Is("exists"); if (ifx) i = 4;
        foreach (var item in Split(t, i, t.Count)) Run(new List<Tok> { t[0], t[1] }.Concat(ifx ? new[] { t[2], t[3] } : Array.Empty<Tok>()).Concat(item).ToList(), c, 0);
        return;
      }
      case "truncate": Truncate(t, c); return;
      case "begin" when w1 is "tran" or "transaction": Begin(c); return;
      case "commit": Commit(c); return;
      case "rollback": Rollback(c); return;
      case "declare": Declare(t, c); return;
      case "set": Set(t, c); return;
      case "return": c.Return = t.Count > 1 ? Values.Long(Eval(t.GetRange(1, t.Count - 1), c)) : 0; c.Stop = true; return;
      case "break": c.Break = true; return;
      case "exec" or "execute": ExecStmt(t, c); return;
      case "select": Select(t, c); return;
      case "with": Run(t, c, 0xC1); return;
      case "insert" when w1 == "bulk": InsertBulk(t); return;
      case "insert": if (!t[1].Is("into")) t.Insert(1, new(K.Word, "INTO")); if (!OpenRowsetInsert(t, c) && !InsertExec(t, c)) Run(t, c, 0xC3); return;
      case "update": Run(t, c, 0xC5); return;
      case "delete": if (!t[1].Is("from")) t.Insert(1, new(K.Word, "FROM")); Run(t, c, 0xC4); return;
      case "create" when w1 is "view": Run(t, c, 0); return;
      default: throw TSql.Starts.Contains(w0) ? Unsupported(t[0].T.ToUpperInvariant() + (w1 != "" ? " " + t[1].T.ToUpperInvariant() : "")) : new SqlError(102, $"Incorrect syntax near '{t[0].T}'.", 15);
    }
  }

  // Items separated by commas at the top level of t[a..b).
  static List<List<Tok>> Split(List<Tok> t, int a, int b) {
    var o = new List<List<Tok>> { new() };
    for (int i = a; i < b; i++) {
      if (t[i].Sym("(")) { int j = TSql.Match(t, i); o[^1].AddRange(t.GetRange(i, j - i + 1)); i = j; }
      else if (t[i].Sym(",")) o.Add(new());
      else o[^1].Add(t[i]);
    }
    return o.Where(x => x.Count > 0).ToList();
  }

  void Done(Ctx c, int cmd, long count) { if (count >= 0) rowcount = count; c.W.Done(c.Kind, 1 | (count >= 0 && !nocount ? 0x10 : 0), cmd, Math.Max(count, 0)); }

  // Rewrites and runs one statement; rows go to the client, a count to a DONE token.
  void Run(List<Tok> t, Ctx c, int cmd) {
    var rw = new Rewriter(this); var r = Query(rw.Sql(t), rw, c);
    if (r.rows != null) { Send(r, rw, c); return; }
    // SQLite's last inserted rowid changes on an insert into any table, so @@IDENTITY moves here
    // even for tables without an identity column, where SQL Server leaves it unchanged.
    if (cmd == 0xC3 && r.changes > 0) identity = raw.sqlite3_last_insert_rowid(conn.Handle);
    Done(c, cmd, cmd == 0 ? -1 : r.changes);
  }
  record Result(List<string> names, List<string> decls, List<object[]> rows, int changes);
  Result Query(string sql, Rewriter rw, Ctx c) {
    foreach (var (v, db) in rw.Catalogs.Distinct()) FillCatalog(v, db);
    using var cmd = conn.CreateCommand(); cmd.CommandText = sql;
    if (Trace) Console.Error.WriteLine("sqlite> " + sql);
    foreach (var v in rw.Vars) cmd.Parameters.AddWithValue(v, Var(v, c) ?? DBNull.Value);
    fnError = null;
    using var r = cmd.ExecuteReader();
    if (r.FieldCount == 0) return new(null, null, null, r.RecordsAffected);
    var names = new List<string>(); var decls = new List<string>();
    raw.sqlite3_prepare_v2(conn.Handle, sql, out sqlite3_stmt st);
    using (st)
      for (int i = 0; i < r.FieldCount; i++) {
        var n = r.GetName(i); bool named = raw.sqlite3_column_origin_name(st, i).utf8_to_string() != null || rw.Names.Contains(n);
        names.Add(named ? n : ""); decls.Add(raw.sqlite3_column_decltype(st, i).utf8_to_string());
      }
    var rows = new List<object[]>();
    while (r.Read()) { var a = new object[r.FieldCount]; r.GetValues(a); for (int i = 0; i < a.Length; i++) if (a[i] is DBNull) a[i] = null; rows.Add(a); }
    return new(names, decls, rows, rows.Count);
  }
  void Send(Result r, Rewriter rw, Ctx c) {
    if (into != null) { into.AddRange(r.rows); return; } // INSERT ... EXEC takes the rows
    var cols = r.names.Select((n, i) => (n, TypeFor(r.decls[i], r.rows.Select(x => x[i])))).ToList();
    var body = new TdsWriter(); body.ColMetadata(cols);
    foreach (var row in fmtOnly ? new() : r.rows) { body.U8(0xD1); for (int i = 0; i < cols.Count; i++) body.Value(cols[i].Item2, row[i]); }
    body.Out.WriteTo(c.W.Out); Done(c, 0xC1, r.rows.Count);
  }
  /// <summary>
  /// Result columns are typed for the wire from the declared type and the values: every character
  /// type goes out as nvarchar, date and datetime2 as datetime, and uniqueidentifier as
  /// nvarchar(36), where SQL Server sends each column in its own type.
  /// </summary>
  static SqlT TypeFor(string decl, IEnumerable<object> values) {
    var (t, a, b) = decl == null ? ("", 0, 0) : Values.Type(decl); var vs = values.Where(v => v != null).ToList();
    int longest = vs.Count == 0 ? 1 : vs.Max(v => v is byte[] x ? x.Length : Values.Text(v).Length);
    bool Fits(object v) => v is not long l || l >= int.MinValue && l <= int.MaxValue;
    switch (t) {
      case "int" or "integer": return vs.All(Fits) ? SqlT.Int(4) : SqlT.Int(8);
      case "bigint": return SqlT.Int(8);
      case "smallint": return SqlT.Int(2);
      case "tinyint": return SqlT.Int(1);
      case "bit": return SqlT.Bit;
      case "float" or "double": return SqlT.Float;
      case "real": return new(0x6D, 4);
      case "decimal" or "numeric": return SqlT.Dec(a == 0 ? 18 : a, b);
      case "money": return SqlT.Money;
      case "smallmoney": return new(0x6E, 4);
      case "datetime" or "smalldatetime" or "datetime2" or "date": return SqlT.DateTime;
      // A character column's length is raised to its longest value, since SQLite does not enforce
      // the declared length as SQL Server does.
      case "char" or "varchar" or "nchar" or "nvarchar" or "sysname": return SqlT.NVar(a < 0 ? -1 : Math.Max(a, longest));
      case "text" or "ntext" or "xml": return SqlT.NVarMax;
      case "varbinary" or "binary" or "image" or "timestamp" or "rowversion": return SqlT.Bin(a < 0 || t == "image" ? -1 : Math.Max(a, longest));
      case "uniqueidentifier": return SqlT.NVar(36);
    }
    if (vs.Count == 0) return SqlT.Int(4);
    if (vs.All(v => v is long)) return vs.All(Fits) ? SqlT.Int(4) : SqlT.Int(8);
    if (vs.All(v => v is long || v is double)) return SqlT.Float;
    if (vs.All(Values.IsDate)) return SqlT.DateTime;
    if (vs.All(v => v is byte[])) return SqlT.Bin(longest);
    return SqlT.NVar(longest);
  }

  object Var(string name, Ctx c) => name switch {
    "@__identity" => identity == 0 ? null : identity, "@__rowcount" => rowcount, "@__trancount" => (long)trancount,
    "@__version" => Server.VersionText,
    _ => c.Vars.TryGetValue(name, out var v) ? v.Value : throw new SqlError(137, $"Must declare the scalar variable \"{name}\".") };
  object Eval(List<Tok> expr, Ctx c) {
    var t = new List<Tok> { new(K.Word, "SELECT") }; t.AddRange(expr);
    var rw = new Rewriter(this); var r = Query(rw.Sql(t), rw, c);
    return r.rows.Count > 0 ? r.rows[0][0] : null;
  }
  bool Cond(List<Tok> cond, Ctx c) {
    var t = new List<Tok> { new(K.Word, "CASE"), new(K.Word, "WHEN") }; t.AddRange(cond);
    t.AddRange(new Tok[] { new(K.Word, "THEN"), new(K.Num, "1"), new(K.Word, "ELSE"), new(K.Num, "0"), new(K.Word, "END") });
    return Values.Long(Eval(t, c)) == 1;
  }
  void Raw(string sql) {
    using var cmd = conn.CreateCommand(); cmd.CommandText = sql;
    try { cmd.ExecuteNonQuery(); } catch (SqliteException e) { throw Map(e); }
  }

  // ---- databases and transactions ----
  void Use(string name, Ctx c) {
    var n = Server.FindDb(name) ?? throw new SqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
    if (trancount > 0 && n != Db) throw Unsupported("USE inside a transaction");
    var old = Db; if (n != Db) Open(n);
    c.W.EnvChange(1, n, old); c.W.Message(false, 5701, 0, $"Changed database context to '{n}'.");
  }
  public string DbName(string name) => Server.FindDb(name) ?? throw new SqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
  // The schema name under which another database is reached; null for the current one.
  public string Attach(string name) {
    var n = Server.FindDb(name) ?? throw new SqlError(208, $"Invalid object name '{name}'.");
    if (n.Equals(Db, StringComparison.OrdinalIgnoreCase)) return null;
    var alias = n.ToLowerInvariant();
    if (attached.Add(alias)) Raw($"ATTACH DATABASE {new Tok(K.Str, Server.PathOf(n)).Sql} AS {Q(alias)}");
    return alias;
  }
  void DropDb(string name) {
    // Only this session's current database is checked, where SQL Server also refuses with error
    // 3702 while any other session uses the database.
    if (name.Equals(Db, StringComparison.OrdinalIgnoreCase)) throw new SqlError(3702, $"Cannot drop database \"{name}\" because it is currently in use.");
    var alias = name.ToLowerInvariant(); if (attached.Remove(alias)) Raw($"DETACH DATABASE {Q(alias)}");
    Server.Drop(name);
  }
  void Begin(Ctx c) {
    if (trancount == 0) { Raw("BEGIN"); tranId = Interlocked.Increment(ref tranIds); c.W.EnvChangeBytes(8, BitConverter.GetBytes(tranId), Array.Empty<byte>()); }
    trancount++;
  }
  void Commit(Ctx c) {
    if (trancount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
    if (trancount == 1) { Raw("COMMIT"); EndTran(c, 9); } else trancount--;
  }
  void Rollback(Ctx c) {
    if (trancount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
    Raw("ROLLBACK"); EndTran(c, 10);
  }
  void EndTran(Ctx c, int type) { trancount = 0; c.W.EnvChangeBytes(type, Array.Empty<byte>(), BitConverter.GetBytes(tranId)); }

  // ---- errors from SQLite, in SQL Server's numbers ----
  SqlError Map(Exception e) {
    if (e is SqlError s) return s;
    if (fnError != null) { var f = fnError; fnError = null; return f; }
    if (e is not SqliteException q) return new SqlError(50000, e.Message);
    var m = Regex.Match(q.Message, @"^SQLite Error \d+: '(.*)'\.?$", RegexOptions.Singleline) is { Success: true } x ? x.Groups[1].Value : q.Message;
    Match g;
    if ((g = Regex.Match(m, @"^no such table: (?:\w+\.)?(.+)$")).Success) return new(208, $"Invalid object name '{g.Groups[1].Value}'.");
    if ((g = Regex.Match(m, @"^no such column: (.+)$")).Success) return new(207, $"Invalid column name '{g.Groups[1].Value.Split('.').Last()}'.");
    if ((g = Regex.Match(m, @"^(?:table|view|trigger) ""?(.+?)""? already exists")).Success) return new(2714, $"There is already an object named '{g.Groups[1].Value}' in the database.");
    if ((g = Regex.Match(m, @"^index (.+) already exists")).Success) return new(1913, $"The operation failed because an index or statistics with name '{g.Groups[1].Value}' already exists.");
    // The constraint named in error 2627 is built as PK_ plus the table name, and the schema is
    // always dbo, where SQL Server names the actual constraint and schema.
    if ((g = Regex.Match(m, @"^UNIQUE constraint failed: (\w+)\.")).Success)
      return q.SqliteExtendedErrorCode == 1555 ? new(2627, $"Violation of PRIMARY KEY constraint 'PK_{g.Groups[1].Value}'. Cannot insert duplicate key in object 'dbo.{g.Groups[1].Value}'.", 14)
        : new(2601, $"Cannot insert duplicate key row in object 'dbo.{g.Groups[1].Value}' with unique index.", 14);
    if ((g = Regex.Match(m, @"^NOT NULL constraint failed: (\w+)\.(\w+)")).Success) return new(515, $"Cannot insert the value NULL into column '{g.Groups[2].Value}', table '{Db}.dbo.{g.Groups[1].Value}'; column does not allow nulls. INSERT fails.");
    if (m.StartsWith("FOREIGN KEY constraint failed") || m.StartsWith("CHECK constraint failed")) return new(547, $"The statement conflicted with a {(m[0] == 'F' ? "FOREIGN KEY" : "CHECK")} constraint. The statement has been terminated.");
    if ((g = Regex.Match(m, @"^near ""(.*)"": syntax error")).Success) return new(102, $"Incorrect syntax near '{g.Groups[1].Value}'.", 15);
    if (m.StartsWith("incomplete input")) return new(102, "Incorrect syntax near the end of the statement.", 15);
    if ((g = Regex.Match(m, @"^no such function: (\w+)")).Success) return new(195, $"'{g.Groups[1].Value}' is not a recognized built-in function name.", 15);
    if ((g = Regex.Match(m, @"^ambiguous column name: (.+)")).Success) return new(209, $"Ambiguous column name '{g.Groups[1].Value}'.");
    if (Regex.IsMatch(m, @"has \d+ columns but \d+ values were supplied|\d+ values for \d+ columns")) return new(213, "Column name or number of supplied values does not match table definition.");
    // A busy or locked SQLite file ends the statement with error 1222, where SQL Server, under its
    // default lock timeout, keeps waiting for the lock.
    if (q.SqliteErrorCode is 5 or 6) return new(1222, "Lock request time out period exceeded.");
    return new(40517, $"Keyword or statement option is not supported in this version of SQL Server: {m}");
  }
}
