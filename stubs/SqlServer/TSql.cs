// Stand-in for SQL Server: T-SQL tokens, the statement tree of a batch, and the rewrite of a statement into SQLite's dialect.
using System.Text;

/// <summary>
/// Splits T-SQL batch text into tokens, groups them into a tree of statements, IF/WHILE nodes and
/// BEGIN...END blocks, and rewrites one statement's tokens into SQLite text. Tokens from
/// TSql.Tokens go to TSql.Parse, and each simple statement's tokens then go through Rewriter.Sql.
/// While rewriting, the Rewriter records the variables, catalog views and other names it meets in
/// its Vars, Catalogs and Names sets for the session to use.
/// </summary>
enum K { Word, Quoted, Str, Num, Var, Sym, Bin }

readonly record struct Tok(K K, string T) {
  public bool Is(string w) => K == K.Word && string.Equals(T, w, StringComparison.OrdinalIgnoreCase);
  public bool Is(params string[] ws) { if (K != K.Word) return false; foreach (var w in ws) if (string.Equals(T, w, StringComparison.OrdinalIgnoreCase)) return true; return false; }
  public bool Sym(string s) => K == K.Sym && T == s;
  public bool Name => K == K.Word || K == K.Quoted;
  static bool Plain(string s) => s.Length > 0 && !char.IsDigit(s[0]) && s.All(c => char.IsAsciiLetterOrDigit(c) || c == '_');
  // The token in SQLite's syntax.
  public string Sql => K switch {
    K.Word => Plain(T) ? T : Q(T), K.Quoted => Q(T), K.Str => "'" + T.Replace("'", "''") + "'", K.Bin => "X'" + T + "'", _ => T };
  // The token in T-SQL's syntax (a stored procedure body is kept this way).
  public string TSql => K switch { K.Quoted => "[" + T.Replace("]", "]]") + "]", K.Str => "N'" + T.Replace("'", "''") + "'", K.Bin => "0x" + T, _ => T };
  public static string Q(string s) => "\"" + s.Replace("\"", "\"\"") + "\"";
  public override string ToString() => TSql;
}

abstract class Node { }
class Stmt : Node { public List<Tok> T; public Stmt(List<Tok> t) { T = t; } }
class Block : Node { public List<Node> Body = new(); }
class IfNode : Node { public List<Tok> Cond; public Node Then, Else; public bool Loop; }

static class TSql {
  public static List<Tok> Tokens(string s) {
    var o = new List<Tok>(); int i = 0, n = s.Length;
    while (i < n) {
      char c = s[i];
      if (char.IsWhiteSpace(c)) { i++; continue; }
      if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
      if (c == '/' && i + 1 < n && s[i + 1] == '*') {
        int depth = 0;
        do { if (s[i] == '/' && i + 1 < n && s[i + 1] == '*') { depth++; i += 2; } else if (s[i] == '*' && i + 1 < n && s[i + 1] == '/') { depth--; i += 2; } else i++; } while (depth > 0 && i < n);
        continue;
      }
      // A double-quoted name always becomes an identifier in this stub, whereas SQL Server reads
      // it as a string when QUOTED_IDENTIFIER is OFF.
      if (c == '[' || c == '"') { char end = c == '[' ? ']' : '"'; o.Add(new(K.Quoted, Delimited(s, ref i, end))); continue; }
      // Plain and N-prefixed strings become the same token kind and always print back as N'...'.
      // So this stub loses the varchar versus nvarchar distinction that SQL Server keeps between
      // the two literals.
      if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'')) { if (c != '\'') i++; o.Add(new(K.Str, Delimited(s, ref i, '\''))); continue; }
      if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X')) { int b = i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++; var h = s[b..i]; o.Add(new(K.Bin, h.Length % 2 == 1 ? "0" + h : h)); continue; }
      if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1]))) {
        int b = i; while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
        if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || ((s[i + 1] == '+' || s[i + 1] == '-') && i + 2 < n && char.IsDigit(s[i + 2])))) { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
        o.Add(new(K.Num, s[b..i])); continue;
      }
      if (c == '@' || c == '#' || c == '_' || char.IsLetter(c)) {
        int b = i++; while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$' || s[i] == '@')) i++;
        o.Add(c == '@' ? new(K.Var, s[b..i].ToLowerInvariant()) : new(K.Word, s[b..i])); continue;
      }
      if (c == '\\' && (i + 1 >= n || !char.IsDigit(s[i + 1]))) { o.Add(new(K.Num, "0.00")); i++; continue; } // a currency sign alone is the money value 0.00
      if (i + 1 < n && new[] { "<=", ">=", "<>", "!=", "!<", "!>", "||" }.Contains(s.Substring(i, 2))) { o.Add(new(K.Sym, s.Substring(i, 2))); i += 2; continue; }
      o.Add(new(K.Sym, c.ToString())); i++;
    }
    return o;
  }
  static string Delimited(string s, ref int i, char end) {
    var b = new StringBuilder(); i++;
    while (true) {
      if (i >= s.Length) throw new SqlError(105, $"Unclosed quotation mark after the character string '{b}'.");
      if (s[i] == end) { if (i + 1 < s.Length && s[i + 1] == end) { b.Append(end); i += 2; continue; } i++; return b.ToString(); }
      b.Append(s[i++]);
    }
  }

  public static int Match(List<Tok> t, int i) {
    for (int d = 0; i < t.Count; i++) { if (t[i].Sym("(")) d++; else if (t[i].Sym(")") && --d == 0) return i; }
    throw new SqlError(102, "Incorrect syntax near ')'.");
  }
  public static string Text(IEnumerable<Tok> t) => string.Join(" ", t.Select(x => x.TSql));

  // ---- statements of a batch ----
  public static readonly HashSet<string> Starts = new(StringComparer.OrdinalIgnoreCase) {
    "select", "insert", "update", "delete", "create", "drop", "alter", "truncate", "use", "if", "else", "while", "begin", "end", "declare", "set",
    "exec", "execute", "print", "return", "commit", "rollback", "save", "raiserror", "throw", "merge", "break", "continue", "backup", "restore",
    "dbcc", "grant", "revoke", "deny", "open", "close", "fetch", "deallocate", "waitfor", "with" };

  public static Block Parse(List<Tok> t) {
    int p = 0; var b = new Block();
    while (true) { while (p < t.Count && t[p].Sym(";")) p++; if (p >= t.Count) return b; b.Body.Add(Statement(t, ref p)); }
  }
  static Node Statement(List<Tok> t, ref int p) {
    while (p < t.Count && t[p].Sym(";")) p++;
    if (p >= t.Count) throw new SqlError(102, "Incorrect syntax near the end of the batch.");
    var x = t[p];
    if (x.Is("if") || x.Is("while")) {
      var n = new IfNode { Loop = x.Is("while") }; p++; int b = p;
      for (int d = 0; p < t.Count; p++) {
        if (t[p].Sym("(")) d++; else if (t[p].Sym(")")) d--;
        else if (d == 0 && t[p].K == K.Word && Starts.Contains(t[p].T) && !t[p].Is("with") && p > b) break;
      }
      n.Cond = t.GetRange(b, p - b); n.Then = Statement(t, ref p);
      int q = p; while (q < t.Count && t[q].Sym(";")) q++;
      if (!n.Loop && q < t.Count && t[q].Is("else")) { p = q + 1; n.Else = Statement(t, ref p); }
      return n;
    }
    if (x.Is("begin") && !(p + 1 < t.Count && t[p + 1].Is("tran", "transaction", "distributed"))) { p++; return Until(t, ref p); }
    return Simple(t, ref p);
  }
  static Block Until(List<Tok> t, ref int p) {
    var b = new Block();
    while (true) {
      while (p < t.Count && t[p].Sym(";")) p++;
      if (p >= t.Count) throw new SqlError(102, "Incorrect syntax near the end of the batch; END expected.");
      if (t[p].Is("end")) { p++; return b; }
      b.Body.Add(Statement(t, ref p));
    }
  }
  static Stmt Simple(List<Tok> t, ref int p) {
    int b = p, cases = 0; var first = t[p]; bool sawSet = false, sawRows = false;
    // Takes the rest of the batch as the module's body wherever the statement appears. SQL Server
    // instead raises an error when CREATE or ALTER of a procedure, view, function or trigger is
    // not the first statement of its batch.
    if ((first.Is("create") || first.Is("alter")) && p + 1 < t.Count && t[p + 1].Is("proc", "procedure", "view", "function", "trigger")) { p = t.Count; return new Stmt(t.GetRange(b, p - b)); }
    for (p++; p < t.Count; p++) {
      var x = t[p]; var prev = t[p - 1];
      if (x.Sym("(")) { p = Match(t, p); continue; }
      if (x.Sym(";")) break;
      if (x.Is("case")) { cases++; continue; }
      if (x.Is("end") && cases > 0) { cases--; continue; }
      if (cases > 0 || x.K != K.Word || !Starts.Contains(x.T) || x.Is("with")) continue;
      if (prev.Is("union", "all", "except", "intersect") && x.Is("select") || prev.Is("on") && x.Is("delete", "update")) continue; // ON DELETE CASCADE
      if (prev.Is("for", "after", "of") || prev.Sym(",") || prev.Is("then") && first.Is("merge")) continue;
      if (x.Is("select") && (first.Is("insert") && !sawRows || first.Is("declare"))) { sawRows = true; continue; }
      if (x.Is("exec", "execute") && first.Is("insert") && !sawRows) { sawRows = true; continue; }
      if (x.Is("select", "insert", "update", "delete") && first.Is("with") && !sawRows) { sawRows = true; continue; } // a CTE's statement
      if (x.Is("set") && (first.Is("update") || first.Is("alter") || first.Is("merge")) && !sawSet) { sawSet = true; continue; }
      if (x.Is("drop", "alter") && first.Is("alter") || x.Is("rollback") && prev.Is("with")) continue; // ALTER DATABASE ... WITH ROLLBACK IMMEDIATE
      if (x.Is("delete", "update", "insert") && first.Is("merge")) continue;
      break;
    }
    return new Stmt(t.GetRange(b, p - b));
  }
}

// Rewrites one T-SQL statement (as tokens) into SQLite text. Names that reach another database, the catalog views,
// functions and variables are noted for the session, which attaches, fills and binds them before running it.
class Rewriter {
  readonly Session ses;
  public readonly HashSet<string> Vars = new();
  public readonly List<(string view, string db)> Catalogs = new();
  public readonly HashSet<string> Names = new(StringComparer.Ordinal); // words of the statement: a result column named by one keeps its name
  public Rewriter(Session s) { ses = s; }

  static readonly HashSet<string> Kw = new(StringComparer.OrdinalIgnoreCase) {
    "select", "from", "where", "and", "or", "not", "as", "on", "join", "inner", "outer", "left", "right", "full", "cross", "is", "in", "like",
    "between", "then", "when", "else", "end", "case", "set", "values", "order", "group", "by", "having", "union", "all", "distinct", "top",
    "into", "insert", "update", "delete", "exists", "escape", "desc", "asc", "limit", "with", "over", "partition", "collate", "default",
    "primary", "key", "references", "check", "unique", "constraint", "table", "create", "drop", "alter", "add", "if", "return", "except", "intersect" };
  static readonly HashSet<string> DateFns = new(StringComparer.OrdinalIgnoreCase) { "datediff" };
  static readonly HashSet<string> Catalog = new(StringComparer.OrdinalIgnoreCase) {
    "objects", "tables", "procedures", "columns", "types", "databases", "sysobjects", "sysdatabases", "database_files", "master_files" };
  // T-SQL functions whose SQLite name differs; the rest are SQLite's own or registered by Functions under their T-SQL name.
  public static readonly Dictionary<string, string> Renamed = new(StringComparer.OrdinalIgnoreCase) {
    ["isnull"] = "ifnull" };

  public string Sql(List<Tok> t) => string.Join(" ", Level(t, 0, t.Count).Select(x => x.Sql));
  public List<Tok> Level(List<Tok> t, int a, int b) {
    var o = new List<Tok>(); List<Tok> limit = null;
    for (int i = a; i < b; i++) {
      var x = t[i];
      if (x.K == K.Word || x.K == K.Quoted) Names.Add(x.T);
      if (x.Sym("(")) {
        int j = TSql.Match(t, i); var fn = o.Count > 0 && o[^1].K == K.Word ? o[^1].T.ToLowerInvariant() : "";
        // Table hints and index options in WITH(...), and a bare (NOLOCK), are dropped here, so
        // they have no effect. SQL Server applies them, for example reading uncommitted rows under
        // NOLOCK.
        if (fn == "with" || (j == i + 2 && t[i + 1].Is("nolock"))) { if (fn == "with") o.RemoveAt(o.Count - 1); i = j; continue; } // table hints, index options
        if (fn == "openrowset" && t[i + 1].Is("bulk")) { // OPENROWSET(BULK 'file', SINGLE_BLOB): the file's bytes as BulkColumn
          o[^1] = new(K.Sym, "("); o.AddRange(new Tok[] { new(K.Word, "SELECT"), new(K.Word, "__readfile"), new(K.Sym, "("), t[i + 2], new(K.Sym, ")"), new(K.Word, "AS"), new(K.Word, "BulkColumn"), new(K.Sym, ")") }); i = j; continue;
        }
        if (fn == "convert" || fn == "cast") { o.RemoveAt(o.Count - 1); o.AddRange(Cast(t, i, j, fn.EndsWith("cast"))); i = j; continue; }
        o.Add(x);
        if (DateFns.Contains(fn) && t[i + 1].K == K.Word) { o.Add(new(K.Str, t[i + 1].T.ToLowerInvariant())); o.AddRange(Level(t, i + 2, j)); }
        else o.AddRange(Level(t, i + 1, j));
        o.Add(t[j]); i = j; continue;
      }
      if (x.Is("top") && i + 1 < b) {
        limit = new() { t[++i] };
        continue;
      }
      // The index kind is discarded in this stub, unlike SQL Server, which keeps a table with a
      // clustered index stored in that index's key order.
      if (x.Is("clustered", "nonclustered")) continue;
      // An ON PRIMARY filegroup placement is dropped here, while SQL Server places the object on
      // that filegroup.
      if (x.Is("on") && i + 1 < b && t[i + 1].Name && t[i + 1].T.Equals("primary", StringComparison.OrdinalIgnoreCase) && (i + 2 >= b || !t[i + 2].Sym("("))) { i++; continue; }
      if (x.Is("max") && i > 0 && t[i - 1].Sym("(") && i + 1 < t.Count && t[i + 1].Sym(")")) { o.Add(new(K.Num, "-1")); continue; }
      if (x.K == K.Var) { o.Add(Variable(x)); continue; }
      if (x.Name && (i + 1 < b && t[i + 1].Sym(".") || x.K == K.Word && Catalog.Contains(x.T) && x.T.StartsWith("sys", StringComparison.OrdinalIgnoreCase))) { i = NameAt(t, i, b, o); continue; }
      if (x.K == K.Word && Renamed.TryGetValue(x.T, out var r) && i + 1 < b && t[i + 1].Sym("(")) {
        o.Add(new(K.Word, r));
        continue;
      }
      // A date written as text beside a comparison is compared as that date, as T-SQL converts it to the datetime it meets.
      if (x.K == K.Str && (Cmp(i > a ? t[i - 1] : default) || Cmp(i + 1 < b ? t[i + 1] : default) || i - 3 >= a && t[i - 1].Is("and") && t[i - 3].Is("between")) && Values.TryDate(x.T) is DateTime d) { o.Add(new(K.Str, Values.Canon(d))); continue; }
      o.Add(x);
    }
    o = Additive(o);
    if (limit != null) { o.Add(new(K.Word, "LIMIT")); o.AddRange(limit); }
    return o;
  }

  static bool Cmp(Tok x) => x.K == K.Sym && x.T is "=" or "<>" or "!=" or "<" or ">" or "<=" or ">=" || x.Is("between");
  Tok Variable(Tok x) {
    var name = x.T switch { "@@identity" or "@@rowcount" or "@@trancount" or "@@version" => "@__" + x.T[2..], _ => x.T };
    Vars.Add(name); return new(K.Var, name);
  }

  // CONVERT(type, expr [, style]) and CAST(expr AS type) become __cast(expr, 'type' [, style]).
  List<Tok> Cast(List<Tok> t, int i, int j, bool cast) {
    int sep = -1;
    for (int k = i + 1, d = 0; k < j; k++) {
      if (t[k].Sym("(")) d++; else if (t[k].Sym(")")) d--;
      else if (d == 0 && (cast ? t[k].Is("as") : t[k].Sym(","))) { sep = k; if (!cast) break; }
    }
    if (sep < 0) throw new SqlError(102, $"Incorrect syntax near '{(cast ? "CAST" : "CONVERT")}'.");
    int typeA = cast ? sep + 1 : i + 1, typeB = cast ? j : sep, exprA = cast ? i + 1 : sep + 1, exprB = cast ? sep : j, style = -1;
    if (!cast) for (int k = exprA, d = 0; k < j; k++) { if (t[k].Sym("(")) d++; else if (t[k].Sym(")")) d--; else if (d == 0 && t[k].Sym(",")) { exprB = k; style = k + 1; break; } }
    var o = new List<Tok> { new(K.Word, "__cast"), new(K.Sym, "(") };
    o.AddRange(Level(t, exprA, exprB)); o.Add(new(K.Sym, ","));
    o.Add(new(K.Str, string.Concat(t.GetRange(typeA, typeB - typeA).Select(x => x.T)).ToLowerInvariant()));
    if (style > 0) { o.Add(new(K.Sym, ",")); o.AddRange(Level(t, style, j)); }
    o.Add(new(K.Sym, ")")); return o;
  }

  // A name of one to four parts: db.schema.object[.column], db..object, schema.object, alias.column, or a catalog view.
  int NameAt(List<Tok> t, int i, int b, List<Tok> o) {
    var parts = new List<string> { t[i].T }; int k = i + 1;
    while (k + 1 < b && t[k].Sym(".")) {
      if (t[k + 1].Name) { parts.Add(t[k + 1].T); k += 2; }
      else if (t[k + 1].Sym(".")) { parts.Add(""); k++; }
      else if (t[k + 1].Sym("*")) break;
      else break;
    }
    foreach (var pp in parts) Names.Add(pp);
    bool Schema(string s) => s == "" || s.Equals("dbo", StringComparison.OrdinalIgnoreCase);
    bool Sys(string s) => s.Equals("sys", StringComparison.OrdinalIgnoreCase);
    string db = null, obj; List<string> rest;
    if (parts.Count == 1) { obj = parts[0]; rest = new(); if (obj.Equals("sysdatabases", StringComparison.OrdinalIgnoreCase)) db = "master"; }
    else if (parts.Count == 2) {
      if (Sys(parts[0]) || Schema(parts[0])) { obj = parts[1]; rest = new(); if (Sys(parts[0])) obj = parts[0] + "." + obj; }
      else { o.Add(Part(parts[0])); o.Add(new(K.Sym, ".")); o.Add(Part(parts[1])); return k - 1; }
    } else if (Schema(parts[0]) && parts.Count == 3) { obj = parts[1]; rest = parts.Skip(2).ToList(); }
    else { db = parts[0]; obj = Sys(parts[1]) ? parts[1] + "." + parts[2] : parts[2]; rest = parts.Skip(3).ToList(); if (!Schema(parts[1]) && !Sys(parts[1])) throw new SqlError(208, $"Invalid object name '{string.Join(".", parts)}'."); }
    if (db != null && obj.StartsWith('#')) db = null; // tempdb..#t
    bool isFn = k < b && t[k].Sym("(") && !Sys(obj) ;
    var view = obj.StartsWith("sys.", StringComparison.OrdinalIgnoreCase) ? obj.ToLowerInvariant()
      : Catalog.Contains(obj) && obj.StartsWith("sys", StringComparison.OrdinalIgnoreCase) && !isFn ? obj.ToLowerInvariant() : null;
    if (view != null && !ses.CatalogKnown(view)) throw new SqlError(208, $"Invalid object name '{string.Join(".", parts)}'.");
    if (view != null) {
      var dbn = ses.DbName(db ?? ses.Db);
      Catalogs.Add((view, dbn)); o.Add(new(K.Word, "temp")); o.Add(new(K.Sym, ".")); o.Add(new(K.Quoted, view + "@" + dbn));
    } else {
      if (db != null) { var alias = ses.Attach(db); if (alias != null) { o.Add(new(K.Quoted, alias)); o.Add(new(K.Sym, ".")); } }
      o.Add(Part(obj));
    }
    foreach (var c in rest) { o.Add(new(K.Sym, ".")); o.Add(Part(c)); }
    return k - 1;
  }
  static Tok Part(string s) => new(K.Quoted, s);

  // Binary + and - become __add/__sub, which add numbers, join strings and move dates as T-SQL does.
  static List<Tok> Additive(List<Tok> o) {
    if (!o.Any(x => x.Sym("+") || x.Sym("-"))) return o;
    for (int i0 = 0; i0 < o.Count; i0++) { // the branches of a CASE first, then the CASE as one term
      if (o[i0].Sym("(")) { i0 = TSql.Match(o, i0); continue; }
      if (!o[i0].Is("case")) continue;
      int e = CaseEnd(o, i0); var inner = Additive(o.GetRange(i0 + 1, e - i0 - 1));
      o = o.Take(i0 + 1).Concat(inner).Concat(o.Skip(e)).ToList(); i0 += inner.Count + 1;
    }
    var r = new List<Tok>(); int i = 0;
    while (i < o.Count) {
      int j = Term(o, i);
      if (j == i) { r.Add(o[i++]); continue; }
      var terms = new List<List<Tok>> { o.GetRange(i, j - i) }; var ops = new List<string>();
      while (j < o.Count && (o[j].Sym("+") || o[j].Sym("-"))) { int k = Term(o, j + 1); if (k == j + 1) break; ops.Add(o[j].T); terms.Add(o.GetRange(j + 1, k - j - 1)); j = k; }
      if (ops.Count == 0 || terms.All(t => t.Count == 1 && t[0].K == K.Num)) r.AddRange(o.GetRange(i, j - i));
      else {
        var acc = terms[0];
        for (int k = 0; k < ops.Count; k++) {
          var n = new List<Tok> { new(K.Word, ops[k] == "+" ? "__add" : "__sub"), new(K.Sym, "(") };
          n.AddRange(acc); n.Add(new(K.Sym, ",")); n.AddRange(terms[k + 1]); n.Add(new(K.Sym, ")")); acc = n;
        }
        r.AddRange(acc);
      }
      i = j;
    }
    return r;
  }
  static int CaseEnd(List<Tok> o, int i) {
    for (int d = 0; i < o.Count; i++) { if (o[i].Sym("(")) i = TSql.Match(o, i); else if (o[i].Is("case")) d++; else if (o[i].Is("end") && --d == 0) return i; }
    throw new SqlError(102, "Incorrect syntax near 'CASE'.");
  }
  static int Term(List<Tok> o, int i) {
    int j = i, last = i; bool expect = true;
    while (j < o.Count) {
      var x = o[j];
      if (expect) {
        if (x.Sym("-") || x.Sym("+") || x.Sym("~")) { j++; continue; }
        if (x.Sym("(")) { j = TSql.Match(o, j) + 1; }
        else if (x.Is("case")) j = CaseEnd(o, j) + 1;
        else if (x.K is K.Quoted or K.Str or K.Num or K.Var or K.Bin || x.K == K.Word && (!Kw.Contains(x.T) || j + 1 < o.Count && o[j + 1].Sym("(") && x.Is("left", "right", "replace"))) j++;
        else if (x.Sym("*") && j > i && o[j - 1].Sym(".")) j++;
        else break;
        expect = false; last = j;
      } else {
        if (x.Sym(".") || x.Sym("*") || x.Sym("/") || x.Sym("%")) { j++; expect = true; continue; }
        if (x.Sym("(") && o[j - 1].K == K.Word) { j = TSql.Match(o, j) + 1; last = j; continue; }
        break;
      }
    }
    return last;
  }
}
