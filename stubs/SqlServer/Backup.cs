// Stand-in for SQL Server: BACKUP, RESTORE, DBCC CHECKDB, database modes and sp_spaceused; a backup file is a SQLite copy of the database with its header in __backup.
using Microsoft.Data.Sqlite;

partial class Session {
  static SqliteConnection OpenFile(string path, bool ro = false) { var c = new SqliteConnection($"Data Source={path};Mode={(ro ? "ReadOnly" : "ReadWriteCreate")};Pooling=False"); c.Open(); return c; }
  static List<object[]> On(SqliteConnection c, string sql, params object[] args) {
    using var cmd = c.CreateCommand(); cmd.CommandText = sql;
    for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i] ?? DBNull.Value);
    using var r = cmd.ExecuteReader(); var o = new List<object[]>();
    do while (r.Read()) { var a = new object[r.FieldCount]; r.GetValues(a); o.Add(a); } while (r.NextResult());
    return o;
  }
  List<object[]> Msdb(string sql, params object[] args) { using var c = OpenFile(Server.PathOf("msdb")); return On(c, sql, args); }
  // A disk path as Windows finds it: either slash, any case.
  public static string Disk(string p) {
    var parts = p.Replace('\\', '/').Split('/'); var d = parts[0] == "" ? "/" : parts[0];
    foreach (var s in parts.Skip(1).Where(s => s != "")) {
      var n = Path.Combine(d, s);
      d = File.Exists(n) || Directory.Exists(n) || !Directory.Exists(d) ? n : Directory.EnumerateFileSystemEntries(d).FirstOrDefault(e => Path.GetFileName(e).Equals(s, OIC)) ?? n;
    }
    return d;
  }
  string NameOf(Tok x, Ctx c) => x.K == K.Var ? Values.Text(Var(x.T, c)) : x.K == K.Str ? Values.Text(Eval(new() { x }, c)) : x.T;
  string DiskArg(List<Tok> t, Ctx c, int with) {
    int d = t.FindIndex(x => x.Is("disk"));
    if (d < 0 || d + 2 > with || !t[d + 1].Sym("=")) throw Unsupported(t[0].T.ToUpperInvariant() + " to a device other than DISK");
    return Disk(Values.Text(Eval(t.GetRange(d + 2, with - d - 2), c)));
  }

  void Backup(List<Tok> t, Ctx c) {
    if (t.Count < 3 || !t[1].Is("database")) throw Unsupported("BACKUP " + (t.Count > 1 ? t[1].T.ToUpperInvariant() : ""));
    var db = DbName(NameOf(t[2], c)); int w = t.FindIndex(x => x.Is("with")); if (w < 0) w = t.Count;
    var file = DiskArg(t, c, w); string name = null; bool diff = false;
    // DIFFERENTIAL only changes the recorded type to I; the file is still a full copy, where SQL
    // Server writes only the extents changed since the last full backup.
    foreach (var o in Split(t, w + 1, t.Count)) { diff |= o[0].Is("differential"); if (o[0].Is("name") && o.Count > 2) name = Values.Text(Eval(o.GetRange(2, o.Count - 2), c)); }
    if (!Directory.Exists(Path.GetDirectoryName(file))) throw new SqlError(3201, $"Cannot open backup device '{file}'. Operating system error 3(The system cannot find the path specified.).");
    var start = Values.Canon(DateTime.Now); File.Delete(file);
    using (var src = OpenFile(Server.PathOf(db))) On(src, "VACUUM INTO @p0", file);
    using (var bak = OpenFile(file)) On(bak, "CREATE TABLE __backup (name, database_name, type, start_date, finish_date); INSERT INTO __backup VALUES (@p0, @p1, @p2, @p3, @p4)", name, db, diff ? "I" : "D", start, Values.Canon(DateTime.Now));
    Msdb("INSERT INTO backupmediafamily (physical_device_name) VALUES (@p0); INSERT INTO backupset (media_set_id, name, database_name, type, backup_start_date, backup_finish_date) VALUES (last_insert_rowid(), @p1, @p2, @p3, @p4, @p5)",
      file, name, db, diff ? "I" : "D", start, Values.Canon(DateTime.Now));
    c.W.Message(false, 3014, 0, $"BACKUP DATABASE{(diff ? " WITH DIFFERENTIAL" : "")} successfully processed.");
  }

  void Restore(List<Tok> t, Ctx c) {
    int w = t.FindIndex(x => x.Is("with")); if (w < 0) w = t.Count;
    var file = DiskArg(t, c, w);
    if (!File.Exists(file)) throw new SqlError(3201, $"Cannot open backup device '{file}'. Operating system error 2(The system cannot find the file specified.).");
    object[] h; using (var bak = OpenFile(file, true)) h = On(bak, "SELECT name, type, database_name, start_date, finish_date FROM __backup").Single();
    switch (t[1].T.ToLowerInvariant()) {
      case "headeronly":
        // HEADERONLY returns five columns here, where SQL Server returns dozens for each backup
        // set.
        Send(new(new() { "BackupName", "BackupType", "DatabaseName", "BackupStartDate", "BackupFinishDate" }, new() { "nvarchar(128)", "smallint", "nvarchar(128)", "datetime", "datetime" },
          new() { new[] { h[0], (string)h[1] == "I" ? 5L : 1L, h[2], h[3], h[4] } }, 1), null, c); return;
      case "filelistonly":
        var p = Server.PathOf((string)h[2]).Replace('/', '\\');
        Send(new(new() { "LogicalName", "PhysicalName", "Type", "FileGroupName" }, new() { "nvarchar(128)", "nvarchar(260)", "char(1)", "nvarchar(128)" },
          new() { new object[] { h[2], p, "D", "PRIMARY" }, new object[] { h[2] + "_log", p + "-wal", "L", null } }, 2), null, c); return;
      case "database": break;
      default: throw Unsupported("RESTORE " + t[1].T.ToUpperInvariant());
    }
    var db = NameOf(t[2], c); var opts = Split(t, w + 1, t.Count);
    if (Server.FindDb(db) != null && !opts.Any(o => o[0].Is("replace")) && !Server.FindDb(db).Equals((string)h[2], OIC))
      throw new SqlError(3154, $"The backup set holds a backup of a database other than the existing '{db}' database.");
    if (Server.FindDb(db) == null) Server.Create(db);
    db = Server.FindDb(db); SqliteConnection.ClearAllPools();
    // Options such as MOVE are ignored: the copy always goes to the target database's own file,
    // where SQL Server places the files as MOVE names them.
    using (var src = OpenFile(file, true)) using (var dst = OpenFile(Server.PathOf(db))) { src.BackupDatabase(dst); On(dst, "DROP TABLE __backup"); }
    Server.Modes[db] = (Server.Mode(db).access, opts.Any(o => o[0].Is("norecovery")) ? "RESTORING" : "ONLINE");
    Msdb("INSERT INTO restorehistory (destination_database_name, restore_date, restore_type, backup_set_id) VALUES (@p0, @p1, @p2, (SELECT max(backup_set_id) FROM backupset s JOIN backupmediafamily m ON m.media_set_id = s.media_set_id WHERE m.physical_device_name = @p3))",
      db, Values.Canon(DateTime.Now), h[1], file);
    c.W.Message(false, 3014, 0, "RESTORE DATABASE successfully processed.");
  }

  void AlterDbSet(string db, List<Tok> t) {
    var (access, state) = Server.Mode(db);
    foreach (var x in t.Skip(4)) {
      if (x.Is("single_user", "multi_user", "restricted_user")) access = x.T.ToUpperInvariant();
      else if (x.Is("online", "offline", "emergency")) state = x.T.ToUpperInvariant();
    }
    Server.Modes[db] = (access, state);
  }

  void Dbcc(List<Tok> t, Ctx c) {
    if (t.Count < 2 || !t[1].Is("checkdb")) throw Unsupported("DBCC " + (t.Count > 1 ? t[1].T.ToUpperInvariant() : ""));
    var db = t.Count > 3 && t[2].Sym("(") ? DbName(NameOf(t[3], c)) : Db;
    List<object[]> bad; using (var x = OpenFile(Server.PathOf(db), true)) bad = On(x, "PRAGMA integrity_check").Where(r => (string)r[0] != "ok").ToList();
    var id = Server.Databases().First(d => d.name == db).id;
    var rows = bad.Select(r => new object[] { 8939L, 16L, 1L, r[0], id }).ToList();
    // Allocation errors are always reported as 0 here, where SQL Server counts them.
    if (!t.Any(x => x.Is("no_infomsgs"))) rows.Add(new object[] { 8989L, 0L, 1L, $"CHECKDB found 0 allocation errors and {bad.Count} consistency errors in database '{db}'.", id });
    if (t.Any(x => x.Is("tableresults"))) // the messages as rows
      Send(new(new() { "Error", "Level", "State", "MessageText", "DbId" }, new() { "int", "int", "int", "nvarchar(2048)", "int" }, rows, rows.Count), null, c);
    else foreach (var r in rows) c.W.Message(false, (int)(long)r[0], (int)(long)r[1], (string)r[3]);
  }

  // sp_spaceused for a whole database: its size, then reserved/data/index/unused in KB.
  void SpaceUsed(string db, Ctx c) {
    db = DbName(db); var kb = new FileInfo(Server.PathOf(db)).Length / 1024;
    // Unallocated space, index_size and unused are fixed at zero, and reserved and data both equal
    // the file size, where SQL Server computes each from its page allocation.
    Send(new(new() { "database_name", "database_size", "unallocated space" }, new() { "nvarchar(128)", "varchar(18)", "varchar(18)" }, new() { new object[] { db, $"{kb / 1024.0:0.00} MB", "0.00 MB" } }, 1), null, c);
    Send(new(new() { "reserved", "data", "index_size", "unused" }, new() { "varchar(18)", "varchar(18)", "varchar(18)", "varchar(18)" }, new() { new object[] { $"{kb} KB", $"{kb} KB", "0 KB", "0 KB" } }, 1), null, c);
  }
}
