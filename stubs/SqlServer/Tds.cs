// Stand-in for SQL Server: the TDS side (MS-TDS 7.4): packets, login, requests, and the tokens of a response.
using System.Buffers.Binary;
using System.Net.Sockets;
using System.Text;

// A column or parameter type as sent on the wire: Code is the TDS type byte, Len its length in bytes (-1 = max, sent as PLP).
class SqlT {
  public byte Code; public int Len; public byte Prec, Scale;
  public SqlT(byte code, int len, byte prec = 0, byte scale = 0) { Code = code; Len = len; Prec = prec; Scale = scale; }
  public static SqlT Int(int n) => new(0x26, n);
  public static readonly SqlT Bit = new(0x68, 1), Float = new(0x6D, 8), Money = new(0x6E, 8), DateTime = new(0x6F, 8), NVarMax = new(0xE7, -1), BinMax = new(0xA5, -1);
  public static SqlT NVar(int chars) => chars < 0 || chars > 4000 ? NVarMax : new(0xE7, Math.Max(chars, 1) * 2);
  public static SqlT Bin(int n) => n < 0 || n > 8000 ? BinMax : new(0xA5, Math.Max(n, 1));
  public static SqlT Dec(int p, int s) => new(0x6A, p <= 9 ? 5 : p <= 19 ? 9 : p <= 28 ? 13 : 17, (byte)p, (byte)s);
}

class TdsWriter {
  public readonly MemoryStream Out = new();
  static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
  public void U8(int v) => Out.WriteByte((byte)v);
  public void U16(int v) { U8(v); U8(v >> 8); }
  public void U32(long v) { U16((int)v); U16((int)(v >> 16)); }
  public void U64(long v) { U32(v); U32(v >> 32); }
  public void Bytes(byte[] b) => Out.Write(b);
  public void BStr(string s) { U8(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
  public void UsStr(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
  // Writes a token whose body starts with a 2-byte length.
  void Sized(byte token, Action<TdsWriter> body) { var t = new TdsWriter(); body(t); U8(token); U16((int)t.Out.Length); Bytes(t.Out.ToArray()); }

  public void EnvChange(int type, string nv, string ov) => Sized(0xE3, t => { t.U8(type); t.BStr(nv); t.BStr(ov); });
  public void EnvChangeBytes(int type, byte[] nv, byte[] ov) => Sized(0xE3, t => { t.U8(type); t.U8(nv.Length); t.Bytes(nv); t.U8(ov.Length); t.Bytes(ov); });
  public void Collate() => EnvChangeBytes(7, Collation, Array.Empty<byte>());
  public void Message(bool error, int number, int cls, string msg, string proc = "", int line = 1) =>
    Sized(error ? (byte)0xAA : (byte)0xAB, t => { t.U32(number); t.U8(1); t.U8(cls); t.UsStr(msg); t.BStr(Server.Name); t.BStr(proc); t.U32(line); });
  /// <summary>
  /// The TDS version and the server version are fixed bytes, whereas SQL Server reports the version
  /// it runs.
  /// </summary>
  public void LoginAck() => Sized(0xAD, t => { t.U8(1); t.Bytes(new byte[] { 0x74, 0, 0, 4 }); t.BStr("Microsoft SQL Server"); t.Bytes(new byte[] { 15, 0, 0x07, 0xD0 }); });
  // kind: 0xFD DONE, 0xFE DONEPROC, 0xFF DONEINPROC; status bits 1 more, 2 error, 0x10 count, 0x20 attention.
  public void Done(int kind, int status, int cmd, long count) { U8(kind); U16(status); U16(cmd); U64(count); }
  public void ReturnStatus(int v) { U8(0x79); U32(v); }

  public void TypeInfo(SqlT t) {
    U8(t.Code);
    if (t.Code == 0xE7 || t.Code == 0xA5) { U16(t.Len < 0 ? 0xFFFF : t.Len); if (t.Code == 0xE7) Bytes(Collation); }
    else { U8(t.Len); if (t.Code == 0x6A) { U8(t.Prec); U8(t.Scale); } }
  }
  public void ColMetadata(IList<(string name, SqlT type)> cols) {
    U8(0x81); U16(cols.Count);
    // Every column goes out with user type 0 and flags 1, which marks it nullable, whereas SQL
    // Server sends each column's own flags.
    foreach (var (name, type) in cols) { U32(0); U16(1); TypeInfo(type); BStr(name); }
  }
  public void ReturnValue(int ordinal, string name, SqlT t, object v) { U8(0xAC); U16(ordinal); BStr(name); U8(1); U32(0); U16(1); TypeInfo(t); Value(t, v); }

  // Writes one value of type t; v is null or a .NET value that Values.To converts.
  public void Value(SqlT t, object v) {
    if (t.Len < 0) { // PLP
      if (v == null) { U64(-1); return; }
      var b = t.Code == 0xE7 ? Encoding.Unicode.GetBytes((string)Values.To(v, "nvarchar")) : (byte[])Values.To(v, "varbinary");
      U64(b.Length); if (b.Length > 0) { U32(b.Length); Bytes(b); } U32(0); return;
    }
    if (t.Code == 0xE7 || t.Code == 0xA5) {
      if (v == null) { U16(0xFFFF); return; }
      var b = t.Code == 0xE7 ? Encoding.Unicode.GetBytes((string)Values.To(v, "nvarchar")) : (byte[])Values.To(v, "varbinary");
      U16(b.Length); Bytes(b); return;
    }
    if (v == null) { U8(0); return; }
    U8(t.Len);
    switch (t.Code) {
      case 0x26: { long n = (long)Values.To(v, "bigint"); for (int i = 0; i < t.Len; i++) U8((int)(n >> (8 * i))); break; }
      case 0x68: U8((long)Values.To(v, "bit") != 0 ? 1 : 0); break;
      case 0x6D: if (t.Len == 4) Bytes(BitConverter.GetBytes((float)(double)Values.To(v, "float"))); else Bytes(BitConverter.GetBytes((double)Values.To(v, "float"))); break;
      case 0x6E: { long m = (long)Math.Round((decimal)Values.To(v, "decimal") * 10000m); if (t.Len == 4) U32(m); else { U32(m >> 32); U32(m); } break; }
      case 0x6F: {
        var d = (DateTime)Values.To(v, "datetime-clr"); var day = new DateTime(1900, 1, 1);
        U32((long)(d.Date - day).TotalDays); U32((long)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)); break;
      }
      case 0x6A: {
        var d = Math.Round((decimal)Values.To(v, "decimal"), t.Scale); U8(d < 0 ? 0 : 1);
        var n = System.Numerics.BigInteger.Abs(new System.Numerics.BigInteger(d * (decimal)Math.Pow(10, t.Scale)));
        var b = n.ToByteArray(); for (int i = 0; i < t.Len - 1; i++) U8(i < b.Length ? b[i] : 0); break;
      }
    }
  }
}

// One client connection: reads requests, hands them to a Session, and sends the answers in packets.
class Tds {
  readonly Server server; readonly TcpClient client; readonly NetworkStream net; Session ses;
  int packetSize = 4096; byte packetId;
  public Tds(Server s, TcpClient c) { server = s; client = c; net = c.GetStream(); }

  (int type, int status, byte[] data) Read() {
    var ms = new MemoryStream(); var h = new byte[8]; int type = -1, status = 0;
    do {
      net.ReadExactly(h); if (type < 0) { type = h[0]; status = h[1]; }
      var body = new byte[BinaryPrimitives.ReadUInt16BigEndian(h.AsSpan(2)) - 8]; net.ReadExactly(body); ms.Write(body);
    } while ((h[1] & 1) == 0);
    return (type, status, ms.ToArray());
  }
  void Send(TdsWriter w, byte type = 4) {
    var b = w.Out.ToArray(); int max = packetSize - 8, pos = 0;
    do {
      int n = Math.Min(max, b.Length - pos); var h = new byte[8];
      h[0] = type; h[1] = (byte)(pos + n >= b.Length ? 1 : 0); BinaryPrimitives.WriteUInt16BigEndian(h.AsSpan(2), (ushort)(n + 8)); h[6] = ++packetId;
      net.Write(h); net.Write(b, pos, n); pos += n;
    } while (pos < b.Length);
  }

  public void Run() {
    try {
      while (true) {
        var (type, status, d) = Read(); var w = new TdsWriter();
        if ((status & 0x18) != 0 && ses != null) ses.Reset(w);
        switch (type) {
          case 18: PreLogin(w); break;
          case 16: if (!Login(d, w)) { Send(w); return; } break;
          case 1: ses.RunBatch(Encoding.Unicode.GetString(d, Skip(d), d.Length - Skip(d)), w); break;
          case 3: ses.RunRpc(new TdsReader(d, Skip(d)), w); break;
          case 14: ses.Transaction(new TdsReader(d, Skip(d)), w); break;
          case 7: ses.BulkLoad(new TdsReader(d, 0), w); break;
          case 6: w.Done(0xFD, 0x20, 0, 0); break;
          default: return;
        }
        Send(w);
      }
    } catch (Exception e) when (e is IOException || e is EndOfStreamException || e is SocketException || e is ObjectDisposedException) {
    } finally { ses?.Close(); client.Close(); }
  }
  static int Skip(byte[] d) => (int)BinaryPrimitives.ReadUInt32LittleEndian(d); // ALL_HEADERS

  void PreLogin(TdsWriter w) {
    // VERSION, ENCRYPTION (not supported), INSTOPT (matched), THREADID, MARS (off)
    byte[] opts = { 0, 1, 2, 3, 4 }; int[] lens = { 6, 1, 1, 4, 1 }; int off = opts.Length * 5 + 1;
    for (int i = 0; i < opts.Length; i++) { w.U8(opts[i]); w.U8(off >> 8); w.U8(off); w.U8(0); w.U8(lens[i]); off += lens[i]; }
    w.U8(0xFF); w.Bytes(new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }); w.U8(2); w.U8(0); w.U32(Environment.CurrentManagedThreadId); w.U8(0);
  }

  bool Login(byte[] d, TdsWriter w) {
    string Str(int at) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2);
    packetSize = Math.Clamp((int)BitConverter.ToUInt32(d, 8), 512, 32767); if (packetSize == 0) packetSize = 4096;
    // The login's password is never read, so any user name is accepted once the database exists,
    // whereas SQL Server authenticates the login before it opens a database.
    string user = Str(40), db = Str(68); if (db == "") db = "master";
    var name = server.FindDb(db);
    if (name == null) {
      w.Message(true, 4060, 11, $"Cannot open database \"{db}\" requested by the login. The login failed.");
      w.Message(true, 18456, 14, $"Login failed for user '{user}'.");
      w.Done(0xFD, 2, 0, 0); return false;
    }
    ses = new Session(server, name);
    w.EnvChange(1, name, "master"); w.Collate(); w.EnvChange(2, "us_english", "");
    w.Message(false, 5701, 0, $"Changed database context to '{name}'."); w.LoginAck();
    w.EnvChange(4, packetSize.ToString(), packetSize.ToString()); w.Done(0xFD, 0, 0, 0);
    return true;
  }
}

class TdsReader {
  readonly byte[] d; public int Pos;
  public TdsReader(byte[] data, int pos) { d = data; Pos = pos; }
  public bool More => Pos < d.Length;
  public int Peek => d[Pos];
  public int End => d.Length;
  public int U8() => d[Pos++];
  public int U16() { Pos += 2; return BitConverter.ToUInt16(d, Pos - 2); }
  public uint U32() { Pos += 4; return BitConverter.ToUInt32(d, Pos - 4); }
  public ulong U64() { Pos += 8; return BitConverter.ToUInt64(d, Pos - 8); }
  public byte[] Bytes(int n) { Pos += n; return d.AsSpan(Pos - n, n).ToArray(); }
  public string BStr() => Encoding.Unicode.GetString(Bytes(U8() * 2));
  // A value of a bulk load ROW, which has the form of an RPC parameter's value after the column's TYPE_INFO.
  public object RowValue(byte[] typeInfo) {
    var both = new TdsReader(typeInfo.Concat(d.AsSpan(Pos, Math.Min(d.Length - Pos, 65552)).ToArray()).ToArray(), 0);
    var v = both.TypedValue().value; Pos += both.Pos - typeInfo.Length; return v;
  }

  // TYPE_INFO followed by a value, as RPC parameters carry them. Returns the type (for an output parameter) and the value as the engine keeps it.
  public (SqlT type, object value) TypedValue() {
    int code = U8();
    switch (code) {
      case 0x30: case 0x34: case 0x38: case 0x7F: case 0x32: case 0x3E: case 0x3B: case 0x3C: case 0x7A: case 0x3D: case 0x3A: { // fixed-length types
        int n = code switch { 0x30 or 0x32 => 1, 0x34 => 2, 0x38 or 0x3B or 0x7A or 0x3A => 4, _ => 8 };
        byte nc = code switch { 0x32 => 0x68, 0x3E or 0x3B => 0x6D, 0x3C or 0x7A => 0x6E, 0x3D or 0x3A => 0x6F, _ => 0x26 };
        return (new SqlT(nc, n), Fixed(nc, n, Bytes(n)));
      }
      // A uniqueidentifier comes back as an uppercase string typed nvarchar(36), not as a GUID
      // value the way SQL Server keeps it.
      case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24: { int max = U8(), n = U8(); return (code == 0x24 ? SqlT.NVar(36) : new SqlT((byte)code, max), n == 0 ? null : Fixed(code, n, Bytes(n))); }
      case 0x6A: case 0x6C: {
        U8(); int p = U8(), s = U8(), n = U8(); var t = SqlT.Dec(p, s);
        if (n == 0) return (t, null);
        bool pos = U8() == 1; var mag = new System.Numerics.BigInteger(Bytes(n - 1).Concat(new byte[] { 0 }).ToArray());
        // Decimal and numeric values become a double, as money does in Fixed, so digits beyond
        // double precision are lost, where SQL Server keeps the exact value.
        return (t, (double)(decimal)mag / Math.Pow(10, s) * (pos ? 1 : -1));
      }
      case 0x28: { int n = U8(); return (SqlT.DateTime, n == 0 ? null : Values.Canon(new DateTime(1, 1, 1).AddDays(Bytes(3).Select((b, i) => b << (8 * i)).Sum()))); }
      case 0x29: case 0x2A: case 0x2B: {
        int scale = U8(), n = U8(); if (n == 0) return (SqlT.DateTime, null);
        var b = Bytes(n); int tl = scale <= 2 ? 3 : scale <= 4 ? 4 : 5; long ticks = 0;
        for (int i = 0; i < tl; i++) ticks |= (long)b[i] << (8 * i);
        var time = TimeSpan.FromTicks(ticks * (long)Math.Pow(10, 7 - scale));
        // A time parameter becomes its text typed nvarchar(16), and a date becomes a datetime,
        // unlike SQL Server, which keeps the time and date types.
        if (code == 0x29) return (SqlT.NVar(16), time.ToString());
        int days = b[tl] | b[tl + 1] << 8 | b[tl + 2] << 16;
        return (SqlT.DateTime, Values.Canon(new DateTime(1, 1, 1).AddDays(days) + time));
      }
      case 0xE7: case 0xA7: case 0xEF: case 0xAF: case 0xA5: case 0xAD: {
        int max = U16(); bool text = code != 0xA5 && code != 0xAD; if (text) Bytes(5);
        bool wide = code == 0xE7 || code == 0xEF;
        var t = text ? (max == 0xFFFF ? SqlT.NVarMax : SqlT.NVar(wide ? max / 2 : max)) : (max == 0xFFFF ? SqlT.BinMax : SqlT.Bin(max));
        byte[] b;
        if (max == 0xFFFF) { ulong total = U64(); if (total == ulong.MaxValue) return (t, null); var ms = new MemoryStream(); uint c; while ((c = U32()) != 0) ms.Write(Bytes((int)c)); b = ms.ToArray(); }
        else { int n = U16(); if (n == 0xFFFF) return (t, null); b = Bytes(n); }
        // The five collation bytes skipped above are ignored, and single-byte text is always
        // decoded as code page 1252, whereas SQL Server decodes it by the collation the client
        // sent.
        return (t, !text ? b : wide ? Encoding.Unicode.GetString(b) : Encoding.GetEncoding(1252).GetString(b));
      }
      case 0x23: case 0x63: case 0x22: {
        U32(); if (code != 0x22) Bytes(5); uint n = U32(); var t = code == 0x22 ? SqlT.BinMax : SqlT.NVarMax;
        if (n == uint.MaxValue) return (t, null); var b = Bytes((int)n);
        return (t, code == 0x22 ? b : code == 0x63 ? Encoding.Unicode.GetString(b) : Encoding.GetEncoding(1252).GetString(b));
      }
      // Types this reader lacks, such as xml, sql_variant or table-valued parameters, end the call
      // with error 8016, though SQL Server accepts them.
      default: throw new SqlError(8016, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. The stand-in does not read parameters of TDS type 0x{code:X2}.");
    }
  }
  static object Fixed(int code, int n, byte[] b) {
    switch (code) {
      case 0x26: { long v = 0; for (int i = 0; i < n; i++) v |= (long)b[i] << (8 * i); if (n < 8 && n > 1 && (b[n - 1] & 0x80) != 0) v -= 1L << (8 * n); return v; }
      case 0x68: return (long)(b[0] != 0 ? 1 : 0);
      case 0x6D: return n == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
      case 0x6E: return (double)(n == 4 ? BitConverter.ToInt32(b) : ((long)BitConverter.ToInt32(b) << 32 | BitConverter.ToUInt32(b, 4))) / 10000.0;
      case 0x6F:
        if (n == 4) return Values.Canon(new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2)));
        return Values.Canon(new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3)));
      default: return new Guid(b).ToString().ToUpperInvariant();
    }
  }
}
