// Stand-in for SQL Server: bulk load (SqlBulkCopy's INSERT BULK and its data stream) and INSERT INTO OPENROWSET of an Excel workbook, which NPOI writes.
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

partial class Session {
  bool fmtOnly; List<Tok> bulkTarget;

  // INSERT BULK table (columns …): the rows come next, in a bulk load message.
  void InsertBulk(List<Tok> t) { int p = t.FindIndex(x => x.Sym("(")); bulkTarget = t.GetRange(2, (p < 0 ? t.Count : p) - 2); }

  // The bulk load message: COLMETADATA, one ROW token a row, DONE.
  public void BulkLoad(TdsReader r, TdsWriter w) {
    var c = new Ctx { W = w }; long n = 0;
    bool ok = Guarded(c, () => {
      if (bulkTarget == null) throw new SqlError(4804, "While reading current row from host, a premature end-of-message was encountered--an incoming data stream was interrupted when the server expected to see more data.");
      if (r.U8() != 0x81) throw new SqlError(4804, "The bulk load data stream does not start with its column metadata.");
      var cols = new List<(string name, byte[] type)>();
      for (int i = 0, count = r.U16(); i < count; i++) { r.U32(); r.U16(); var ti = r.Bytes(TypeInfoLength(r)); cols.Add((r.BStr(), ti)); }
      using var cmd = conn.CreateCommand();
      cmd.CommandText = $"INSERT INTO {new Rewriter(this).Sql(bulkTarget)} ({string.Join(", ", cols.Select(x => Q(x.name)))}) VALUES ({string.Join(", ", cols.Select((_, i) => "@p" + i))})";
      while (r.More && r.Peek == 0xD1) {
        r.U8(); cmd.Parameters.Clear();
        for (int i = 0; i < cols.Count; i++) cmd.Parameters.AddWithValue("@p" + i, r.RowValue(cols[i].type) ?? DBNull.Value);
        try { cmd.ExecuteNonQuery(); } catch (SqliteException x) { throw Map(x); }
        n++;
      }
    });
    bulkTarget = null; w.Done(0xFD, ok ? 0x10 : 2, 0xC3, ok ? n : 0);
  }
  // The length of a TYPE_INFO as COLMETADATA carries it, for the types a table of the stand-in reports.
  static int TypeInfoLength(TdsReader r) => r.Peek switch {
    0x30 or 0x32 or 0x34 or 0x38 or 0x7F or 0x3E or 0x3B or 0x3C or 0x7A or 0x3D or 0x3A => 1,
    0x26 or 0x68 or 0x6D or 0x6E or 0x6F or 0x24 => 2,
    0x6A or 0x6C => 4,
    0xE7 or 0xA7 or 0xEF or 0xAF => 8,
    0xA5 or 0xAD => 3,
    var code => throw new SqlError(4804, $"The stand-in does not bulk load columns of TDS type 0x{code:X2}.") };

  // sp_tablecollations_100: a row a column (colid, name, tds_collation, collation); the collations are left NULL.
  void TableCollations(string table, Ctx c) {
    var name = new Rewriter(this).Sql(TSql.Tokens(table.TrimStart('.')));
    var rows = Rows($"SELECT cid + 1, name, NULL, NULL FROM pragma_table_info('{name.Trim('"').Replace("'", "''")}')");
    if (rows.Count == 0) throw new SqlError(208, $"Invalid object name '{table}'.");
    Send(new Result(new() { "colid", "name", "tds_collation", "collation" }, new() { "int", "nvarchar(128)", "varbinary(5)", "nvarchar(128)" }, rows, rows.Count), null, c);
  }

  // INSERT INTO OPENROWSET('Microsoft.ACE.OLEDB.12.0', 'Excel 12.0;Database=<file>;', 'SELECT <columns> FROM [<sheet>$]') <query>:
  // the query's rows go under the sheet's last row, each value into the column whose header the inner SELECT names.
  bool OpenRowsetInsert(List<Tok> t, Ctx c) {
    if (t.Count < 4 || !t[2].Is("openrowset") || !t[3].Sym("(")) return false;
    int close = TSql.Match(t, 3); var a = Split(t, 4, close).Select(x => x.Count == 1 && x[0].K == K.Str ? x[0].T : null).ToList();
    if (a.Count != 3 || a.Contains(null) || !a[0].Equals("Microsoft.ACE.OLEDB.12.0", OIC)) throw new SqlError(7403, $"The OLE DB provider \"{a[0]}\" has not been registered.");
    var file = Regex.Match(a[1], @"Database=([^;]+)", RegexOptions.IgnoreCase).Groups[1].Value;
    var q = Regex.Match(a[2], @"^\s*SELECT\s+(.+?)\s+FROM\s+\[?([^\]$]+)\$?\]?\s*$", RegexOptions.IgnoreCase);
    if (file == "" || !q.Success) throw new SqlError(7357, $"Cannot process the object \"{a[2]}\". The OLE DB provider \"Microsoft.ACE.OLEDB.12.0\" indicates that either the object has no columns or the current user does not have permissions on that object.");
    var path = Disk(file);
    if (!File.Exists(path)) throw new SqlError(7303, $"Cannot initialize the data source object of OLE DB provider \"Microsoft.ACE.OLEDB.12.0\" for linked server \"(null)\". The file '{file}' was not found.");
    var rw = new Rewriter(this); var r = Query(rw.Sql(t.GetRange(close + 1, t.Count - close - 1)), rw, c);
    IWorkbook wb; using (var fs = File.OpenRead(path)) wb = path.EndsWith(".xls", OIC) ? new HSSFWorkbook(fs) : new XSSFWorkbook(fs);
    var sheet = wb.GetSheet(q.Groups[2].Value) ?? throw new SqlError(7357, $"Cannot process the object \"{a[2]}\". The sheet '{q.Groups[2].Value}' was not found.");
    var header = sheet.GetRow(sheet.FirstRowNum);
    var at = q.Groups[1].Value.Split(',').Select(n => n.Trim().Trim('[', ']')).Select(n => header?.Cells.FirstOrDefault(x => x.ToString().Equals(n, OIC))?.ColumnIndex
      ?? throw new SqlError(207, $"Invalid column name '{n}'.")).ToList();
    if (at.Count != r.names.Count) throw new SqlError(213, "Column name or number of supplied values does not match table definition.");
    int next = sheet.LastRowNum + 1;
    foreach (var row in r.rows) {
      var x = sheet.CreateRow(next++);
      for (int i = 0; i < at.Count; i++) if (row[i] is double d) x.CreateCell(at[i]).SetCellValue(d); else if (row[i] is long l) x.CreateCell(at[i]).SetCellValue(l); else if (row[i] != null) x.CreateCell(at[i]).SetCellValue(Values.Text(row[i]));
    }
    using (var fs = File.Create(path)) wb.Write(fs);
    Done(c, 0xC3, r.rows.Count); return true;
  }
}
