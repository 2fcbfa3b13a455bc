// Stand-in for SQL Server: the statements that take more than a rewrite (tables, variables, procedures) and the catalog views.
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

partial class Session {
  static Tok W(string s) => new(K.Word, s);
  static Tok S(string s) => new(K.Sym, s);
  static readonly StringComparison OIC = StringComparison.OrdinalIgnoreCase;
  static bool IsText(string t) => t is "char" or "varchar" or "nchar" or "nvarchar" or "text" or "ntext" or "sysname";

  List<object[]> Rows(string sql, params object[] args) {
    using var cmd = conn.CreateCommand(); cmd.CommandText = sql; fnError = null;
    for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i] ?? DBNull.Value);
    try {
      using var r = cmd.ExecuteReader(); var o = new List<object[]>();
      while (r.Read()) { var a = new object[r.FieldCount]; r.GetValues(a); for (int i = 0; i < a.Length; i++) if (a[i] is DBNull) a[i] = null; o.Add(a); }
      return o;
    } catch (SqliteException e) { throw Map(e); }
  }

  // ---- tables ----
  void CreateTable(List<Tok> t, Ctx c, bool temp) {
    int open = t.FindIndex(2, x => x.Sym("("));
    if (open < 0) throw Unsupported("CREATE TABLE without a column list");
    var name = t.GetRange(2, open - 2); var items = Split(t, open + 1, TSql.Match(t, open));
    temp |= name[^1].T.StartsWith('#');
    string ident = null; long seed = 1;
    foreach (var it in items) {
      int k = it.FindIndex(x => x.Is("identity"));
      if (k > 0 && !it[0].Is("constraint", "primary", "unique", "foreign", "check", "index")) {
        ident = it[0].T;
        // Only the IDENTITY seed is read; the increment is never read, so ids always rise by one
        // here, unlike SQL Server, which steps by the declared increment.
        if (k + 1 < it.Count && it[k + 1].Sym("(")) seed = long.Parse(string.Concat(it.Skip(k + 2).TakeWhile(x => !x.Sym(",") && !x.Sym(")")).Select(x => x.T)));
      }
    }
    var o = new List<Tok> { W("CREATE") }; if (temp) o.Add(W("TEMP")); o.Add(W("TABLE")); o.AddRange(name); o.Add(S("("));
    var dates = new List<(string col, string type)>(); bool first = true;
    foreach (var it in items) {
      List<Tok> x = it;
      // An inline INDEX clause is dropped and creates no index, unlike SQL Server, which builds
      // the index with the table.
      if (it[0].Is("index")) continue;
      if (it[0].Is("constraint", "primary", "unique", "foreign", "check")) {
        int pk = it.FindIndex(y => y.Is("primary"));
        if (pk >= 0 && ident != null) {
          int op = it.FindIndex(pk, y => y.Sym("("));
          var cols = Split(it, op + 1, TSql.Match(it, op));
          if (cols.Count == 1 && cols[0][0].T.Equals(ident, OIC)) continue; // the identity column is the key already
          x = new List<Tok>(it); x[pk] = W("UNIQUE"); x.RemoveAt(pk + 1);
        }
      } else x = Column(it, ident, dates);
      if (!first) o.Add(S(",")); o.AddRange(x); first = false;
    }
    o.Add(S(")"));
    Run(o, c, 0);
    var tn = new Rewriter(this).Level(name, 0, name.Count);
    string schema = temp ? "temp" : tn.Count == 3 ? tn[0].T : "main", table = tn[^1].T;
    if (ident != null && seed != 1) Raw($"INSERT INTO {Q(schema)}.sqlite_sequence (name, seq) VALUES ({new Tok(K.Str, table).Sql}, {seed - 1})");
    // A rowversion column takes the database's next rowversion (@@DBTS, counted in __dbts from 2000) on each insert and update.
    var rv = dates.FirstOrDefault(d => d.type is "timestamp" or "rowversion").col; dates.RemoveAll(d => d.col == rv);
    if (rv != null) {
      Raw($"CREATE TABLE IF NOT EXISTS {Q(schema)}.__dbts (v INTEGER); INSERT INTO {Q(schema)}.__dbts SELECT 2000 WHERE NOT EXISTS (SELECT 1 FROM {Q(schema)}.__dbts)");
      foreach (var ev in new[] { "INSERT", $"UPDATE ON {Q(table)} WHEN NEW.{Q(rv)} IS OLD.{Q(rv)}" })
        Raw($"CREATE TRIGGER {Q(schema)}.{Q("__rv_" + ev[..6] + "_" + table)} AFTER {(ev == "INSERT" ? $"INSERT ON {Q(table)}" : ev)} BEGIN UPDATE __dbts SET v = v + 1; " +
          $"UPDATE {Q(table)} SET {Q(rv)} = __cast((SELECT v FROM __dbts), 'timestamp') WHERE rowid = NEW.rowid; END");
    }
    // Dates are kept in one text form whatever form they were written in, as SQL Server converts them on the way in.
    if (dates.Count > 0)
      foreach (var ev in new[] { "INSERT", "UPDATE OF " + string.Join(", ", dates.Select(d => Q(d.col))) })
        Raw($"CREATE {(temp ? "TEMP TRIGGER " : $"TRIGGER {Q(schema)}.")}{Q("__dt_" + ev[..6] + "_" + table)} AFTER {ev} ON {Q(table)} BEGIN UPDATE {Q(table)} SET " +
          string.Join(", ", dates.Select(d => $"{Q(d.col)} = __cast({Q(d.col)}, '{d.type}')")) + " WHERE rowid = NEW.rowid; END");
  }

  // One column definition in SQLite's form: identity as AUTOINCREMENT, text compared without case, defaults in parentheses.
  static List<Tok> Column(List<Tok> it, string ident, List<(string, string)> dates) {
    var x = new List<Tok> { it[0] }; int i = 1; string type = "";
    if (i < it.Count && it[i].Name && !it[i].Is("as", "constraint", "not", "null", "default", "primary", "unique", "check", "references", "collate", "identity")) {
      type = it[i].T; x.Add(W(it[i++].T.Equals("rowversion", OIC) ? "timestamp" : type)); // rowversion is timestamp in the catalog
      if (i < it.Count && it[i].Sym("(")) { int j = TSql.Match(it, i); type += string.Concat(it.GetRange(i, j - i + 1).Select(y => y.T)); x.AddRange(it.GetRange(i, j - i + 1)); i = j + 1; }
    }
    if (it[0].T.Equals(ident, OIC)) {
      x = new() { it[0], W("INTEGER"), W("PRIMARY"), W("KEY"), W("AUTOINCREMENT") };
      for (; i < it.Count; i++) {
        if (it[i].Is("identity")) { if (i + 1 < it.Count && it[i + 1].Sym("(")) i = TSql.Match(it, i + 1); }
        else if (it[i].Is("constraint") && i + 2 < it.Count && it[i + 2].Is("primary")) i++;
        else if (it[i].Is("primary")) i++;
        else x.Add(it[i]);
      }
      return x;
    }
    var tb = Values.Type(type).name; bool collate = false;
    if (tb is "datetime" or "smalldatetime" or "datetime2" or "date" or "timestamp" or "rowversion") dates.Add((it[0].T, tb));
    // ROWGUIDCOL, SPARSE, FILESTREAM and NOT FOR REPLICATION are accepted and then dropped, while
    // SQL Server gives each of them its effect on the column.
    for (; i < it.Count; i++) {
      var y = it[i];
      if (y.Is("collate") && i + 1 < it.Count) { x.Add(y); x.Add(W(it[++i].T.Contains("_CS", OIC) || it[i].T.Contains("_BIN", OIC) ? "BINARY" : "NOCASE")); collate = true; }
      else if (y.Is("default") && i + 1 < it.Count && it[i + 1].K == K.Word && !it[i + 1].Is("null")) {
        int e = i + 1; if (e + 1 < it.Count && it[e + 1].Sym("(")) e = TSql.Match(it, e + 1);
        x.Add(y); x.Add(S("(")); x.AddRange(it.GetRange(i + 1, e - i)); x.Add(S(")")); i = e;
      }
      else if (y.Is("rowguidcol", "sparse", "filestream")) { }
      else if (y.Is("not") && i + 2 < it.Count && it[i + 1].Is("for") && it[i + 2].Is("replication")) i += 2;
      else x.Add(y);
    }
    // SQLite's NOCASE folds only ASCII letters, so accented or other non-ASCII letters still
    // compare by case here, unlike SQL Server's case-insensitive collations.
    if (IsText(tb) && !collate) { x.Add(W("COLLATE")); x.Add(W("NOCASE")); }
    return x;
  }

  void AlterTable(List<Tok> t, Ctx c) {
    int k = t.FindIndex(2, x => x.Is("add", "drop", "alter", "with", "check", "nocheck"));
    if (k < 0) throw new SqlError(102, $"Incorrect syntax near '{t[^1].T}'.");
    var pre = t.GetRange(0, k);
    if (t[k].Is("add") && k + 1 < t.Count && !t[k + 1].Is("constraint", "primary", "unique", "foreign", "check")) {
      foreach (var it in Split(t, k + 1, t.Count)) Run(pre.Concat(new[] { W("ADD"), W("COLUMN") }).Concat(Column(it, null, new())).ToList(), c, 0);
      return;
    }
    // Only ADD of columns is carried out; ADD CONSTRAINT, DROP, ALTER COLUMN and WITH CHECK or
    // NOCHECK throw here, where SQL Server performs them.
    throw Unsupported("ALTER TABLE " + string.Join(" ", t.Skip(k).Take(2).Select(x => x.T.ToUpperInvariant())));
  }

  void Truncate(List<Tok> t, Ctx c) {
    var name = t.GetRange(2, t.Count - 2);
    // Clearing the sqlite_sequence entry restarts ids at 1, not at a seed declared with
    // IDENTITY(seed, ...), whereas SQL Server's TRUNCATE restarts at the declared seed.
    Run(new List<Tok> { W("DELETE"), W("FROM") }.Concat(name).ToList(), c, 0);
    var tn = new Rewriter(this).Level(name, 0, name.Count); var schema = tn.Count == 3 ? tn[0].T : "main";
    if (Rows($"SELECT 1 FROM {Q(schema)}.sqlite_master WHERE name = 'sqlite_sequence'").Count > 0) Raw($"DELETE FROM {Q(schema)}.sqlite_sequence WHERE name = {new Tok(K.Str, tn[^1].T).Sql}");
  }

  // ---- variables ----
  record Decl(string Name, string Type, List<Tok> Default, bool Output);
  static List<Decl> Decls(List<Tok> t, int a, int b) {
    var o = new List<Decl>();
    foreach (var it in Split(t, a, b)) {
      if (it[0].K != K.Var) throw new SqlError(102, $"Incorrect syntax near '{it[0].T}'.");
      int i = 1; if (i < it.Count && it[i].Is("as")) i++;
      // Cursor and table variables are rejected, although SQL Server accepts both.
      if (i < it.Count && it[i].Is("cursor", "table")) throw Unsupported(it[i].T.ToUpperInvariant());
      var type = new StringBuilder();
      while (i < it.Count && !it[i].Sym("=") && !it[i].Is("output", "out", "readonly")) type.Append(it[i++].T);
      List<Tok> def = null; bool output = false;
      if (i < it.Count && it[i].Sym("=")) { int j = i + 1; while (j < it.Count && !it[j].Is("output", "out", "readonly")) j++; def = it.GetRange(i + 1, j - i - 1); i = j; }
      for (; i < it.Count; i++) output |= it[i].Is("output", "out");
      o.Add(new(it[0].T, type.ToString().ToLowerInvariant(), def, output));
    }
    return o;
  }
  void Declare(List<Tok> t, Ctx c) {
    foreach (var d in Decls(t, 1, t.Count))
      c.Vars[d.Name] = new Variable { Type = d.Type, Value = d.Default == null ? null : Values.Cast(Eval(d.Default, c), d.Type) };
  }
  void Set(List<Tok> t, Ctx c) {
    if (t.Count > 3 && t[1].K == K.Var) {
      if (!c.Vars.TryGetValue(t[1].T, out var v)) throw new SqlError(137, $"Must declare the scalar variable \"{t[1].T}\".");
      int i = 2; string op = null;
      if (t[i].K == K.Sym && "+-*/".Contains(t[i].T) && t[i + 1].Sym("=")) op = t[i++].T;
      if (!t[i].Sym("=")) throw new SqlError(102, $"Incorrect syntax near '{t[i].T}'.");
      var expr = t.GetRange(i + 1, t.Count - i - 1);
      if (op != null) expr = new List<Tok> { t[1], S(op), S("(") }.Concat(expr).Append(S(")")).ToList();
      v.Value = Values.Cast(Eval(expr, c), v.Type); return;
    }
    bool on = t.Count > 2 && t[^1].Is("on");
    switch (t.Count > 1 ? t[1].T.ToLowerInvariant() : "") {
      case "nocount": nocount = on; return;
      // SET ROWCOUNT is accepted only with 0; any other count throws, where SQL Server would cap
      // the rows that later statements touch.
      case "rowcount" when t.Count > 2 && t[2].T == "0": return;
      case "fmtonly": fmtOnly = on; return;
      // Only the OFF setting is accepted for these options; ON throws, unlike SQL Server.
      case "implicit_transactions" or "parseonly" or "noexec" when !on: return;
      // These options are accepted and ignored, so for example SET DATEFORMAT does not change how
      // dates are read and SET IDENTITY_INSERT has no effect, unlike SQL Server.
      case "identity_insert" or "transaction" or "ansi_nulls" or "quoted_identifier" or "arithabort" or "ansi_warnings" or "ansi_padding" or "concat_null_yields_null"
        or "numeric_roundabort" or "dateformat" or "datefirst" or "language" or "deadlock_priority" or "lock_timeout" or "textsize" or "no_browsetable"
        or "statistics" or "ansi_null_dflt_on" or "ansi_defaults" or "cursor_close_on_commit" or "context_info": return;
      default: throw Unsupported("SET " + (t.Count > 1 ? t[1].T.ToUpperInvariant() : ""));
    }
  }

  // ---- SELECT that assigns variables or makes a table ----
  void Select(List<Tok> t, Ctx c) {
    int i = 1; if (i < t.Count && t[i].Is("distinct", "all")) i++;
    if (i < t.Count && t[i].Is("top")) i = t[i + 1].Sym("(") ? TSql.Match(t, i + 1) + 1 : i + 2;
    if (i + 1 < t.Count && t[i].K == K.Var && t[i + 1].Sym("=")) { AssignSelect(t, i, c); return; }
    Run(t, c, 0xC1);
  }
  void AssignSelect(List<Tok> t, int i, Ctx c) {
    var q = t.GetRange(0, i); var targets = new List<string>(); bool start = true;
    for (int k = i; k < t.Count; k++) {
      if (t[k].Sym("(")) { int j = TSql.Match(t, k); q.AddRange(t.GetRange(k, j - k + 1)); k = j; start = false; continue; }
      if (start && t[k].K == K.Var && k + 1 < t.Count && t[k + 1].Sym("=")) { targets.Add(t[k++].T); start = false; continue; }
      if (t[k].Is("from", "where", "group", "order", "having", "union")) { q.AddRange(t.GetRange(k, t.Count - k)); break; }
      start = t[k].Sym(","); q.Add(t[k]);
    }
    var rw = new Rewriter(this); var r = Query(rw.Sql(q), rw, c);
    if (r.rows.Count > 0)
      for (int k = 0; k < targets.Count; k++) {
        if (!c.Vars.TryGetValue(targets[k], out var v)) throw new SqlError(137, $"Must declare the scalar variable \"{targets[k]}\".");
        v.Value = Values.Cast(r.rows[^1][k], v.Type);
      }
    rowcount = r.rows.Count;
  }

  // ---- procedures ----
  // INSERT INTO t [(columns)] EXEC ...: the rows that the procedure or batch returns go into t.
  bool InsertExec(List<Tok> t, Ctx c) {
    int e = t.FindIndex(x => x.Is("exec", "execute")); if (e < 0) return false;
    var rows = new List<object[]>(); into = rows;
    try { ExecStmt(t.GetRange(e, t.Count - e), c); } finally { into = null; }
    var head = new Rewriter(this).Sql(t.GetRange(0, e));
    foreach (var row in rows) Rows($"{head} VALUES ({string.Join(",", row.Select((_, i) => "@p" + i))})", row);
    Done(c, 0xC3, rows.Count); return true;
  }
  void ExecStmt(List<Tok> t, Ctx c) {
    if (t.Count > 1 && t[1].Sym("(")) {
      var sql = Values.Text(Eval(t.GetRange(2, TSql.Match(t, 1) - 2), c));
      Exec(TSql.Parse(TSql.Tokens(sql)), new Ctx { W = c.W, Kind = c.Kind }); return;
    }
    int i = 1;
    string name;
    { var sb = new StringBuilder(t[i++].T); while (i < t.Count && t[i].Sym(".")) { sb.Append('.'); i++; if (i < t.Count && t[i].Name) sb.Append(t[i++].T); } name = sb.ToString(); }
    var args = new List<Arg>();
    foreach (var it in Split(t, i, t.Count)) {
      var a = new Arg(); int k = 0, end = it.Count;
      if (it.Count > 2 && it[0].K == K.Var && it[1].Sym("=")) { a.Name = it[0].T; k = 2; }
      if (it[^1].Is("output", "out")) { a.Output = true; end--; }
      var val = it.GetRange(k, end - k);
      if (val.Count == 1 && val[0].Is("default")) a.Default = true;
      else if (val.Count == 1 && val[0].K == K.Word) a.Value = val[0].T;
      else a.Value = Eval(val, c);
      if (a.Output) a.Target = val.Count == 1 && val[0].K == K.Var ? val[0].T : throw new SqlError(179, "Cannot use the OUTPUT option when passing a constant to a stored procedure.");
      args.Add(a);
    }
    Call(name, args, c);
    foreach (var a in args.Where(x => x.Output)) if (c.Vars.TryGetValue(a.Target, out var v)) v.Value = Values.Cast(a.Result, v.Type);
  }

  long Call(string name, List<Arg> args, Ctx c) {
    var parts = name.Split('.').Select(p => p.Trim().Trim('[', ']', '"')).ToList(); var proc = parts[^1];
    List<Decl> decls; string body;
    // sp_spaceused is served only when no object name is given; a call with @objname falls through
    // to the stored-procedure lookup and fails with error 2812, where SQL Server reports that
    // object's size.
    if (proc.Equals("sp_spaceused", OIC) && args.Count(a => a.Name != "@updateusage") == 0) { SpaceUsed(parts.Count >= 3 ? parts[0] : Db, c); return 0; }
    if (proc.Equals("sp_tablecollations_100", OIC) && args.Count == 1) { TableCollations(Values.Text(args[0].Value), c); return 0; }
    if (proc.Equals("sp_executesql", OIC)) {
      if (args.Count == 0) throw new SqlError(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.");
      body = Values.Text(args[0].Value); var d = args.Count > 1 ? Values.Text(args[1].Value) : null;
      decls = d == null ? new() : Decls(TSql.Tokens(d), 0, TSql.Tokens(d).Count); args = args.Skip(2).ToList();
    } else {
      var alias = parts.Count >= 3 ? Attach(parts[0]) ?? "main" : "main";
      var rows = Rows($"SELECT 1 FROM {Q(alias)}.sqlite_master WHERE name = '__procs'").Count == 0 ? new() : Rows($"SELECT params, body FROM {Q(alias)}.__procs WHERE name = @p0", proc);
      if (rows.Count == 0) throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
      var pt = TSql.Tokens((string)rows[0][0]); decls = Decls(pt, 0, pt.Count); body = (string)rows[0][1];
    }
    var pc = new Ctx { W = c.W, Kind = 0xFF };
    if (args.Count(a => a.Name == null) > decls.Count) throw new SqlError(8144, $"Procedure or function {proc} has too many arguments specified.");
    foreach (var a in args) if (a.Name != null && !decls.Any(d => d.Name == a.Name)) throw new SqlError(8145, $"{a.Name} is not a parameter for procedure {proc}.");
    for (int k = 0; k < decls.Count; k++) {
      var d = decls[k]; var a = args.FirstOrDefault(x => x.Name == d.Name) ?? (k < args.Count && args[k].Name == null ? args[k] : null);
      object v = a != null && !a.Default ? a.Value
        : d.Default != null ? Eval(d.Default, pc) : throw new SqlError(201, $"Procedure or function '{proc}' expects parameter '{d.Name}', which was not supplied.");
      pc.Vars[d.Name] = new Variable { Type = d.Type, Value = Values.Cast(v, d.Type) };
      if (a != null) a.Target ??= d.Name; if (a != null) a.Bound = d.Name;
    }
    Exec(TSql.Parse(TSql.Tokens(body)), pc);
    foreach (var a in args) if (a.Output && a.Bound != null) a.Result = pc.Vars[a.Bound].Value;
    return pc.Return ?? 0;
  }

  void CreateProc(List<Tok> t, bool alter) {
    // Only the last part of the name is kept, so the schema is dropped and equal names in
    // different schemas collide, unlike SQL Server, which keeps procedures per schema.
    int i = 3; var name = t[2].T;
    while (i + 1 < t.Count && t[i].Sym(".")) { name = t[i + 1].T; i += 2; }
    int asAt = -1;
    for (int k = i; k < t.Count; k++) {
      if (t[k].Sym("(")) { k = TSql.Match(t, k); continue; }
      if (t[k].Is("as") && !t[k - 1].Is("execute", "exec")) { asAt = k; break; }
    }
    if (asAt < 0) throw new SqlError(102, $"Incorrect syntax near '{t[^1].T}'.");
    // Options after WITH, such as RECOMPILE or EXECUTE AS, are cut off and have no effect here.
    var ps = t.GetRange(i, asAt - i); int w = ps.FindIndex(x => x.Is("with")); if (w >= 0) ps = ps.GetRange(0, w);
    if (ps.Count > 0 && ps[0].Sym("(") && TSql.Match(ps, 0) == ps.Count - 1) ps = ps.GetRange(1, ps.Count - 2);
    Decls(ps, 0, ps.Count);
    Raw("CREATE TABLE IF NOT EXISTS __procs (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT, created TEXT)");
    bool exists = Rows("SELECT 1 FROM __procs WHERE name = @p0", name).Count > 0;
    if (exists && !alter) throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
    if (!exists && alter) throw new SqlError(208, $"Invalid object name '{name}'.");
    Rows("INSERT OR REPLACE INTO __procs VALUES (@p0, @p1, @p2, @p3)", name, TSql.Text(ps), TSql.Text(t.Skip(asAt + 1)), Values.Canon(DateTime.Now));
  }

  // ---- catalog ----
  // @@DBTS, the last rowversion the database gave (MIN_ACTIVE_ROWVERSION() is the next).
  public long Dbts() => Rows("SELECT 1 FROM sqlite_master WHERE name = '__dbts'").Count == 0 ? 2000 : (long)Rows("SELECT v FROM __dbts")[0][0];
  public object ObjectId(string name) {
    var parts = name.Split('.').Select(p => p.Trim().Trim('[', ']', '"')).ToList(); var obj = parts[^1];
    string db = parts.Count >= 3 ? parts[^3] : null, schema = obj.StartsWith('#') ? "temp" : db == null || db.Equals(Db, OIC) ? "main" : attached.Contains(db.ToLowerInvariant()) ? db.ToLowerInvariant() : null;
    if (schema != null) return Lookup(conn, schema, obj);
    var n = Server.FindDb(db); if (n == null) return null;
    using var other = new SqliteConnection($"Data Source={Server.PathOf(n)};Mode=ReadOnly;Pooling=False"); other.Open();
    return Lookup(other, "main", obj);
  }
  static object Lookup(SqliteConnection c, string schema, string obj) {
    using var cmd = c.CreateCommand(); cmd.Parameters.AddWithValue("@n", obj);
    // Only tables, views and stored procedures are found; other objects such as constraints or
    // triggers give null here, unlike SQL Server's OBJECT_ID.
    cmd.CommandText = $"SELECT rowid FROM {Q(schema)}.sqlite_master WHERE type IN ('table', 'view') AND name = @n COLLATE NOCASE";
    var r = cmd.ExecuteScalar(); if (r != null) return r;
    cmd.CommandText = $"SELECT 1 FROM {Q(schema)}.sqlite_master WHERE name = '__procs'"; if (cmd.ExecuteScalar() == null) return null;
    cmd.CommandText = $"SELECT rowid + 1000000 FROM {Q(schema)}.__procs WHERE name = @n"; return cmd.ExecuteScalar();
  }

  const string ObjCols = "name nvarchar(128), object_id int, principal_id int, schema_id int, parent_object_id int, type char(2), type_desc nvarchar(60), create_date datetime, modify_date datetime, is_ms_shipped bit";
  static readonly Dictionary<string, string> CatalogCols = new() {
    ["sys.objects"] = ObjCols, ["sys.tables"] = ObjCols, ["sys.procedures"] = ObjCols,
    ["sysobjects"] = "name nvarchar(128), id int, xtype char(2), uid smallint, type char(2), crdate datetime, parent_obj int",
    ["sys.columns"] = "object_id int, name nvarchar(128), column_id int, system_type_id tinyint, user_type_id int, max_length smallint, precision tinyint, scale tinyint, is_nullable bit, is_identity bit",
    ["sys.types"] = "name nvarchar(128), system_type_id tinyint, user_type_id int, schema_id int, max_length smallint, precision tinyint, scale tinyint, is_nullable bit, is_user_defined bit",
    ["sys.databases"] = "name nvarchar(128), database_id int, create_date datetime, compatibility_level tinyint, collation_name nvarchar(128), state tinyint, state_desc nvarchar(60), is_read_only bit, snapshot_isolation_state tinyint, snapshot_isolation_state_desc nvarchar(60), recovery_model tinyint, recovery_model_desc nvarchar(60), user_access tinyint, user_access_desc nvarchar(60)",
    ["sys.database_files"] = "file_id int, type tinyint, type_desc nvarchar(60), name nvarchar(128), physical_name nvarchar(260), state tinyint, state_desc nvarchar(60), size int",
    ["sys.master_files"] = "database_id int, file_id int, type tinyint, type_desc nvarchar(60), name nvarchar(128), physical_name nvarchar(260), state tinyint, state_desc nvarchar(60), size int",
    ["sysdatabases"] = "name nvarchar(128), dbid smallint, crdate datetime, cmptlevel tinyint, filename nvarchar(260)",
  };
  // SQL Server's system types with their documented ids and sizes.
  static readonly (string name, int id, int uid, int len, int prec, int scale)[] Types = {
    ("image", 34, 34, 16, 0, 0), ("text", 35, 35, 16, 0, 0), ("uniqueidentifier", 36, 36, 16, 0, 0), ("date", 40, 40, 3, 10, 0), ("time", 41, 41, 5, 16, 7),
    ("datetime2", 42, 42, 8, 27, 7), ("tinyint", 48, 48, 1, 3, 0), ("smallint", 52, 52, 2, 5, 0), ("int", 56, 56, 4, 10, 0), ("smalldatetime", 58, 58, 4, 16, 0),
    ("real", 59, 59, 4, 24, 0), ("money", 60, 60, 8, 19, 4), ("datetime", 61, 61, 8, 23, 3), ("float", 62, 62, 8, 53, 0), ("sql_variant", 98, 98, 8016, 0, 0),
    ("ntext", 99, 99, 16, 0, 0), ("bit", 104, 104, 1, 1, 0), ("decimal", 106, 106, 17, 38, 38), ("numeric", 108, 108, 17, 38, 38), ("smallmoney", 122, 122, 4, 10, 4),
    ("bigint", 127, 127, 8, 19, 0), ("varbinary", 165, 165, 8000, 0, 0), ("varchar", 167, 167, 8000, 0, 0), ("binary", 173, 173, 8000, 0, 0), ("char", 175, 175, 8000, 0, 0),
    ("timestamp", 189, 189, 8, 0, 0), ("nvarchar", 231, 231, 8000, 0, 0), ("nchar", 239, 239, 8000, 0, 0), ("xml", 241, 241, -1, 0, 0), ("sysname", 231, 256, 256, 0, 0) };

  static readonly List<string> States = new() { "ONLINE", "RESTORING", "RECOVERING", "RECOVERY_PENDING", "SUSPECT", "EMERGENCY", "OFFLINE" }, Access = new() { "MULTI_USER", "SINGLE_USER", "RESTRICTED_USER" };
  public bool CatalogKnown(string view) => CatalogCols.ContainsKey(view);
  void FillCatalog(string view, string db) {
    var tn = "temp." + Q(view + "@" + db);
    Raw($"DROP TABLE IF EXISTS {tn}");
    Raw($"CREATE TEMP TABLE {Q(view + "@" + db)} ({Regex.Replace(CatalogCols[view], @"(char\(\d+\))", "$1 COLLATE NOCASE")})");
    foreach (var row in CatalogRows(view, db).ToList())
      Rows($"INSERT INTO {tn} VALUES ({string.Join(",", row.Select((_, i) => "@p" + i))})", row);
  }
  IEnumerable<object[]> CatalogRows(string view, string db) {
    var dbs = Server.Databases(); var me = dbs.First(d => d.name == db);
    switch (view) {
      // Compatibility level, collation, snapshot isolation, recovery model and read-only flag are
      // fixed values for every database, whereas SQL Server reports each database's own settings.
      case "sys.databases": return dbs.Select(d => { var (ua, st) = Server.Mode(d.name); return new object[] { d.name, d.id, d.created, 150, "SQL_Latin1_General_CP1_CI_AS", States.IndexOf(st), st, 0, 1, "ON", 3, "SIMPLE", Access.IndexOf(ua), ua }; });
      case "sys.database_files": return new[] { new object[] { 1, 0, "ROWS", db, me.path, 0, "ONLINE", (int)(new FileInfo(me.path).Length / 8192) } };
      case "sys.master_files": // the data file and SQLite's write-ahead log, in 8 KB pages
        return dbs.SelectMany(d => new[] { new object[] { d.id, 1, 0, "ROWS", d.name, d.path, 0, "ONLINE", (int)(new FileInfo(d.path).Length / 8192) },
          new object[] { d.id, 2, 1, "LOG", d.name + "_log", d.path + "-wal", 0, "ONLINE", File.Exists(d.path + "-wal") ? (int)(new FileInfo(d.path + "-wal").Length / 8192) : 0 } });
      case "sysdatabases": return dbs.Select(d => new object[] { d.name, d.id, d.created, 150, d.path });
      case "sys.types": return Types.Select(x => new object[] { x.name, x.id, x.uid, 4, x.len, x.prec, x.scale, 1, 0 });
    }
    var alias = db.Equals(Db, OIC) ? "main" : Attach(db);
    var objs = Rows($"SELECT rowid, name, CASE type WHEN 'table' THEN 'U' ELSE 'V' END, sql FROM {Q(alias)}.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND substr(name, 1, 2) <> '__'");
    if (Rows($"SELECT 1 FROM {Q(alias)}.sqlite_master WHERE name = '__procs'").Count > 0) objs.AddRange(Rows($"SELECT rowid + 1000000, name, 'P', '' FROM {Q(alias)}.__procs"));
    string Desc(object k) => (string)k switch { "U" => "USER_TABLE", "V" => "VIEW", _ => "SQL_STORED_PROCEDURE" };
    var want = view switch { "sys.tables" => "U", "sys.procedures" => "P", _ => null };
    switch (view) {
      case "sys.objects" or "sys.tables" or "sys.procedures":
        // Every object is given schema_id 1, principal_id null, and the database's creation date
        // as both create_date and modify_date, while SQL Server reports each object's own schema
        // and dates.
        return objs.Where(o => want == null || (string)o[2] == want).Select(o => new object[] { o[1], o[0], null, 1, 0, o[2], Desc(o[2]), me.created, me.created, 0 });
      case "sysobjects": return objs.Select(o => new object[] { o[1], o[0], o[2], 1, o[2], me.created, 0 });
    }
    var list = new List<object[]>();
    foreach (var o in objs.Where(o => (string)o[2] != "P"))
      foreach (var col in Rows($"PRAGMA {Q(alias)}.table_info({Q((string)o[1])})")) { // cid, name, type, notnull, dflt_value, pk
        bool ident = (long)col[5] == 1 && ((string)col[2]).Equals("integer", OIC) && ((string)o[3] ?? "").Contains("AUTOINCREMENT", OIC);
        // An identity column is always reported as int, even one declared bigint, because it was
        // stored as INTEGER.
        var (tn, a, b) = Values.Type(ident || ((string)col[2]).Equals("integer", OIC) ? "int" : (string)col[2] == "" ? "sql_variant" : (string)col[2]);
        var ty = Types.FirstOrDefault(x => x.name == tn); if (ty.name == null) ty = Types.First(x => x.name == "sql_variant");
        int wide = tn.StartsWith('n') ? 2 : 1, len = tn.EndsWith("char") || tn.EndsWith("binary") ? (a < 0 ? -1 : wide * Math.Max(a, 1)) : ty.len;
        bool dec = tn is "decimal" or "numeric"; int prec = dec ? (a == 0 ? 18 : a) : ty.prec, scale = dec ? b : ty.scale;
        long colid = (long)col[0] + 1; bool nullable = (long)col[3] == 0 && (long)col[5] == 0;
        list.Add(new object[] { o[0], col[1], colid, ty.id, ty.uid, len, prec, scale, nullable ? 1 : 0, ident ? 1 : 0 }); // sys.columns
      }
    return list;
  }
}
