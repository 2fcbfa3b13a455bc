// Stand-in for SQL Server: value conversions as T-SQL makes them, and the T-SQL functions that SQLite lacks.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

class SqlError : Exception {
  public readonly int Number, Class;
  public SqlError(int number, string msg, int cls = 16) : base(msg) { Number = number; Class = cls; }
}

static class Values {
  static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
  // Dates are kept as text in this one form, which sorts and compares as the dates do.
  public static string Canon(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
  static readonly Regex CanonRx = new(@"^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$");
  public static bool IsDate(object v) => v is string s && CanonRx.IsMatch(s);

  public static (string name, int a, int b) Type(string t) {
    var m = Regex.Match(t.Replace("\"", "").Replace("[", "").Replace("]", "").Trim().ToLowerInvariant(), @"^([a-z_0-9]+)\s*(?:\(\s*(-?\d+|max)\s*(?:,\s*(\d+)\s*)?\))?");
    int a = m.Groups[2].Success ? (m.Groups[2].Value == "max" ? -1 : int.Parse(m.Groups[2].Value)) : 0;
    return (m.Groups[1].Value, a, m.Groups[3].Success ? int.Parse(m.Groups[3].Value) : 0);
  }
  static string Show(object v) => v is byte[] b ? "0x" + Convert.ToHexString(b) : Convert.ToString(v, Inv);
  static SqlError Fail(object v, string to) => new(v is string ? 245 : 8114, $"Conversion failed when converting the {(v is string ? "varchar" : "numeric")} value '{Show(v)}' to data type {to}.");

  public static long Long(object v, string to = "int") {
    switch (v) {
      case long l: return l;
      case double d: return (long)Math.Truncate(d);
      case string s when long.TryParse(s.Trim(), NumberStyles.AllowLeadingSign, Inv, out var l): return l;
      case string s when to == "bit" && bool.TryParse(s.Trim(), out var f): return f ? 1 : 0;
      case byte[] b: { long r = 0; foreach (var x in b) r = r << 8 | x; return r; }
      default: throw Fail(v, to);
    }
  }
  public static double Double(object v, string to = "float") => v switch {
    long l => l, double d => d,
    string s when double.TryParse(s.Trim(), NumberStyles.Float, Inv, out var d) => d,
    _ => throw Fail(v, to) };
  static readonly string[] Forms = { "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyyMMdd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyyMMdd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss.FFFFFFF" };
  static readonly Regex DateTextRx = new(@"^(\d{1,2}/\d{1,2}/\d{4}|\d{4}-\d{2}-\d{2})([ T]\d{1,2}:\d{2}(:\d{2}(\.\d+)?)?( ?[AP]M)?)?$", RegexOptions.IgnoreCase);
  public static DateTime? TryDate(string s) { try { return CanonRx.IsMatch(s) || !DateTextRx.IsMatch(s) ? null : Date(s); } catch (SqlError) { return null; } }
  public static DateTime Date(object v, long style = 0) {
    if (v is long || v is double) return new DateTime(1900, 1, 1).AddDays(Double(v));
    var s = (v as string ?? throw Fail(v, "datetime")).Trim();
    if (DateTime.TryParseExact(s, Forms, Inv, DateTimeStyles.None, out var d)) return d;
    if (DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, out d)) return d;
    throw new SqlError(241, "Conversion failed when converting date and/or time from character string.");
  }
  /// <summary>
  /// Only styles 0, 100 and 106 are formatted; any other style gives the yyyy-MM-dd HH:mm:ss.fff
  /// text, not SQL Server's own format for that style.
  /// </summary>
  static string DateText(DateTime d, long style) => style switch {
    0 or 100 => d.ToString("MMM", Inv) + " " + d.Day.ToString().PadLeft(2) + " " + d.Year + " " + d.ToString("h:mmtt", Inv).PadLeft(7),
    106 => d.ToString("dd MMM yyyy", Inv), _ => Canon(d) };
  public static string Text(object v, long style = 0) => v switch {
    string s when style != 0 && IsDate(s) || IsDate(v) => DateText(Date(v), style),
    string s => s, double d => d.ToString("R", Inv), byte[] b => Encoding.Latin1.GetString(b), _ => Convert.ToString(v, Inv) };

  // CAST/CONVERT into a value SQLite keeps: long, double, string or byte[].
  public static object Cast(object v, string type, long style = 0) {
    if (v == null) return null;
    var (t, a, b) = Type(type);
    switch (t) {
      // No range check is made, so 300 cast to tinyint comes back as 300, where SQL Server raises
      // an arithmetic overflow error.
      case "int": case "integer": case "bigint": case "smallint": case "tinyint": return v is string vs && vs.Contains('.') ? throw Fail(v, t) : Long(v, t);
      case "bit": return Long(v, "bit") != 0 ? 1L : 0L;
      case "float": case "real": return Double(v, t);
      case "decimal": case "numeric": case "money": case "smallmoney": {
        // Decimal values are held as doubles, so past about 15 significant digits they lose
        // precision that SQL Server's exact decimal keeps.
        double d = Math.Round(Double(v, t), t.EndsWith("money") ? 4 : b, MidpointRounding.AwayFromZero);
        return !t.EndsWith("money") && b == 0 ? (long)d : d;
      }
      case "datetime": case "smalldatetime": case "datetime2": return Canon(Date(v, style));
      case "date": return Date(v, style).ToString("yyyy-MM-dd", Inv);
      case "time": return Date(v, style).ToString("HH:mm:ss", Inv);
      case "char": case "varchar": case "nchar": case "nvarchar": case "text": case "ntext": case "sysname": case "xml": case "uniqueidentifier": {
        var s = Text(v, style); if (a == 0 && type.IndexOf('(') < 0 && (t.EndsWith("char"))) a = 30;
        if (a > 0 && s.Length > a) s = s[..a];
        return t.EndsWith("char") && !t.Contains("var") && a > 0 ? s.PadRight(a) : s;
      }
      // The length in binary(n) or varbinary(n) is ignored, and a number always becomes 8 bytes,
      // where SQL Server truncates or pads to n and turns an int into 4 bytes.
      case "varbinary": case "binary": case "image": case "timestamp": case "rowversion": return v is byte[] ? v : v is string bs ? Encoding.Latin1.GetBytes(bs) : BitConverter.GetBytes(Long(v)).Reverse().ToArray();
      default: throw new SqlError(243, $"Type {type} is not a defined system type.");
    }
  }

  // For the writer of a result: the .NET value of the wire type named by kind.
  public static object To(object v, string kind) => kind switch {
    "nvarchar" => Text(v), "varbinary" => v as byte[] ?? Encoding.Latin1.GetBytes(Text(v)), "bigint" => Long(v), "bit" => Long(v, "bit"),
    "float" => Double(v), "decimal" => v is string s ? decimal.Parse(s, NumberStyles.Float, Inv) : (decimal)Double(v, "decimal"), _ => Date(v) };

  static object N(object v) => v is DBNull ? null : v;
  static object Add(object a, object b, int sign) {
    a = N(a); b = N(b); if (a == null || b == null) return null;
    if (sign > 0 && a is string sa && b is string sb) return sa + sb;
    if (sign > 0 && a is byte[] ba && b is byte[] bb) return ba.Concat(bb).ToArray();
    if (a is byte[] || b is byte[]) { a = a is byte[] xa ? Long(xa) : a; b = b is byte[] xb ? Long(xb) : b; } // binary with a number: bigint
    if (IsDate(a) && !IsDate(b)) return Canon(Date(a).AddDays(sign * Double(b)));
    if (IsDate(b) && sign > 0) return Canon(Date(b).AddDays(Double(a)));
    if (IsDate(a) && IsDate(b)) return Canon(new DateTime(1900, 1, 1) + (Date(a) - Date(b)));
    object x = a is string ? (a.ToString().Contains('.') ? Double(a) : Long(a)) : a, y = b is string ? (b.ToString().Contains('.') ? Double(b) : Long(b)) : b;
    if (x is long l1 && y is long l2) return l1 + sign * l2;
    return Double(x) + sign * Double(y);
  }

  /// <summary>
  /// DATEDIFF accepts only the day part here; SQL Server's other dateparts, such as month or hour,
  /// fail with error 155.
  /// </summary>
  static readonly Dictionary<string, string> Parts = new() {
    ["day"] = "day" };
  static string Part(object p) => Parts.TryGetValue(Convert.ToString(p).ToLowerInvariant(), out var r) ? r : throw new SqlError(155, $"'{p}' is not a recognized datepart option.");
  static long DateDiff(string p, DateTime a, DateTime b) => (long)(b.Date - a.Date).TotalDays;

  // Functions under their T-SQL names, on each connection a session opens.
  public static void Register(SqliteConnection c, Session s) {
    void F1(string n, Func<object, object> f) => c.CreateFunction<object, object>(n, a => s.Guard(() => N(a) == null ? null : f(a)), true);
    void F2(string n, Func<object, object, object> f) => c.CreateFunction<object, object, object>(n, (a, b) => s.Guard(() => N(a) == null || N(b) == null ? null : f(a, b)), true);
    void FN(string n, Func<object[], object> f, bool det = true) => c.CreateFunction<object>(n, args => s.Guard(() => f(args.Select(N).ToArray())), det);
    FN("__cast", a => a[0] == null ? null : Cast(a[0], (string)a[1], a.Length > 2 ? Long(a[2]) : 0));
    FN("__add", a => Add(a[0], a[1], 1)); FN("__sub", a => Add(a[0], a[1], -1));
    FN("getdate", a => Canon(DateTime.Now), false);
    F1("len", a => (long)Text(a).TrimEnd(' ').Length);
    FN("charindex", a => a[0] == null || a[1] == null ? null : (long)Text(a[1]).IndexOf(Text(a[0]), Math.Max(0, (int)(a.Length > 2 ? Long(a[2]) - 1 : 0)), StringComparison.OrdinalIgnoreCase) + 1);
    F2("left", (a, n) => { var t = Text(a); return t[..Math.Clamp((int)Long(n), 0, t.Length)]; });
    FN("datediff", a => a[1] == null || a[2] == null ? null : DateDiff(Part(a[0]), Date(a[1]), Date(a[2])));
    FN("min_active_rowversion", a => Cast(s.Dbts() + 1, "timestamp"), false);
    FN("db_name", a => a.Length == 0 || a[0] == null ? s.Db : s.Server.Databases().FirstOrDefault(d => d.id == Long(a[0])).name, false);
    FN("object_id", a => a[0] == null ? null : s.ObjectId(Text(a[0])), false);
    FN("databasepropertyex", a => s.Server.FindDb(Text(a[0])) is string d ? Text(a[1]).ToLowerInvariant() switch {
      "status" => s.Server.Mode(d).state, "useraccess" => s.Server.Mode(d).access, "updateability" => "READ_WRITE", "recovery" => "SIMPLE", "collation" => "SQL_Latin1_General_CP1_CI_AS", _ => null } : null, false);
    F1("__readfile", a => File.ReadAllBytes(Session.Disk(Text(a))));
    FN("serverproperty", a => Text(a[0]).ToLowerInvariant() switch {
      "productversion" => Server.Version, "productlevel" => "RTM", "edition" => "Developer Edition (64-bit)", "engineedition" => 3L, "productmajorversion" => "15",
      "machinename" or "servername" => Server.Name, "collation" => "SQL_Latin1_General_CP1_CI_AS", "isclustered" or "isintegratedsecurityonly" => 0L, _ => null }, false);
  }
}
