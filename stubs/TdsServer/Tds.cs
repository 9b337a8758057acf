// SQL Server stand-in for this machine: TDS 7.4 wire format (packets, tokens, column types).
using System.Numerics;
using System.Text;

namespace TdsServer;

/// <summary>Reads whole TDS messages (one or more packets up to the EOM bit).</summary>
class TdsReader
{
    readonly Stream _s;
    public TdsReader(Stream s) { _s = s; }

    public bool ReadMessage(out byte type, out byte status, out byte[] payload)
    {
        type = 0; status = 0; payload = null;
        var ms = new MemoryStream();
        var head = new byte[8];
        bool first = true;
        while (true)
        {
            if (!ReadFull(head, 8)) return false;
            int len = (head[2] << 8) | head[3];
            var body = new byte[len - 8];
            if (!ReadFull(body, body.Length)) return false;
            if (first) { type = head[0]; status = head[1]; first = false; }
            ms.Write(body, 0, body.Length);
            if ((head[1] & 0x01) != 0) break;
        }
        payload = ms.ToArray();
        return true;
    }

    bool ReadFull(byte[] b, int n)
    {
        int off = 0;
        while (off < n)
        {
            int r = _s.Read(b, off, n - off);
            if (r <= 0) return false;
            off += r;
        }
        return true;
    }
}

/// <summary>Builds a reply message and sends it in packets.</summary>
class TdsWriter
{
    public MemoryStream Buf = new MemoryStream();
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

    public void B(byte v) => Buf.WriteByte(v);
    public void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
    public void I32(int v) { U16(v & 0xFFFF); U16((v >> 16) & 0xFFFF); }
    public void U32(uint v) => I32((int)v);
    public void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
    public void Bytes(byte[] b) => Buf.Write(b, 0, b.Length);
    public void UStr(string s) { var b = Encoding.Unicode.GetBytes(s); Bytes(b); }
    public void BVarChar(string s) { s ??= ""; B((byte)s.Length); UStr(s); }
    public void USVarChar(string s) { s ??= ""; U16(s.Length); UStr(s); }

    public void Send(Stream s, byte type, int packetSize)
    {
        var data = Buf.ToArray();
        int max = packetSize - 8, off = 0; byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var pkt = new byte[n + 8];
            pkt[0] = type; pkt[1] = (byte)(off + n >= data.Length ? 1 : 0);
            pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8);
            // Only the packet id is filled in; the SPID and window bytes stay zero, whereas SQL
            // Server puts its session id in the SPID field of the packets it sends.
            pkt[6] = id++;
            Array.Copy(data, off, pkt, 8, n);
            s.Write(pkt, 0, pkt.Length);
            off += n;
        } while (off < data.Length);
        s.Flush();
        Buf = new MemoryStream();
    }

    // ---- tokens ----
    public void EnvChange(byte type, string newV, string oldV)
    {
        var w = new TdsWriter(); w.B(type); w.BVarChar(newV); w.BVarChar(oldV);
        B(0xE3); U16((int)w.Buf.Length); Bytes(w.Buf.ToArray());
    }
    public void EnvChangeBin(byte type, byte[] newV, byte[] oldV)
    {
        var w = new TdsWriter(); w.B(type);
        w.B((byte)newV.Length); w.Bytes(newV); w.B((byte)oldV.Length); w.Bytes(oldV);
        B(0xE3); U16((int)w.Buf.Length); Bytes(w.Buf.ToArray());
    }
    public void LoginAck()
    {
        // The reported TDS version and program version are fixed bytes, and the server name is
        // always "Microsoft SQL Server", whatever the client sent; SQL Server reports its real
        // version here.
        var w = new TdsWriter(); w.B(1); w.Bytes(new byte[] { 0x74, 0, 0, 4 });
        w.BVarChar("Microsoft SQL Server"); w.Bytes(new byte[] { 11, 0, 0, 0 });
        B(0xAD); U16((int)w.Buf.Length); Bytes(w.Buf.ToArray());
    }
    public void Message(bool error, int number, byte cls, string msg, string proc = "")
    {
        var w = new TdsWriter(); w.I32(number); w.B(1); w.B(cls);
        if (msg.Length > 4000) msg = msg.Substring(0, 4000);
        // The state is always 1, the server name always "TdsServer" and the line number always 1,
        // while SQL Server reports the real state, its own instance name and the line of the batch
        // that raised the message.
        w.USVarChar(msg); w.BVarChar("TdsServer"); w.BVarChar(proc); w.I32(1);
        B(error ? (byte)0xAA : (byte)0xAB); U16((int)w.Buf.Length); Bytes(w.Buf.ToArray());
    }
    public void Done(byte token, int status, int curCmd, long count)
    {
        B(token); U16(status); U16(curCmd); I64(count);
    }
    public const int DoneMore = 1, DoneError = 2, DoneCount = 0x10;
}

enum TdsKind { Int1, Int2, Int4, Int8, Bit, Flt4, Flt8, Money, Numeric, DateTime, Guid, NVarChar, NVarCharMax, NText, VarBinaryMax, Image }

class TdsColumn
{
    public string Name;
    public TdsKind Kind;
    public int Size;          // nvarchar length in characters
    public byte Precision = 38, Scale;
    public bool Identity;
    public bool Nullable = true;
    public bool Key;
    public int TableIndex;    // 1-based into the TABNAME list, 0 = expression
    public string BaseColumn;
    public string TableName;

    public void WriteMeta(TdsWriter w)
    {
        w.I32(0);
        int flags = (Nullable ? 0x01 : 0) | 0x08 | (Identity ? 0x10 : 0);
        w.U16(flags);
        if (!Nullable)
        {
            byte f = Kind switch { TdsKind.Int1 => 0x30, TdsKind.Int2 => 0x34, TdsKind.Int4 => 0x38, TdsKind.Int8 => 0x7F, TdsKind.Bit => 0x32, TdsKind.Flt4 => 0x3B, TdsKind.Flt8 => 0x3E, TdsKind.Money => 0x3C, TdsKind.DateTime => 0x3D, _ => 0 };
            if (f != 0) { w.B(f); w.BVarChar(Name); return; }
        }
        switch (Kind)
        {
            case TdsKind.Int1: w.B(0x26); w.B(1); break;
            case TdsKind.Int2: w.B(0x26); w.B(2); break;
            case TdsKind.Int4: w.B(0x26); w.B(4); break;
            case TdsKind.Int8: w.B(0x26); w.B(8); break;
            case TdsKind.Bit: w.B(0x68); w.B(1); break;
            case TdsKind.Flt4: w.B(0x6D); w.B(4); break;
            case TdsKind.Flt8: w.B(0x6D); w.B(8); break;
            case TdsKind.Money: w.B(0x6E); w.B(8); break;
            // Numeric columns always declare, and WriteValueN always sends, 17 value bytes
            // whatever the precision; SQL Server sizes them by precision (5, 9, 13 or 17 bytes).
            case TdsKind.Numeric: w.B(0x6C); w.B(17); w.B(Precision); w.B(Scale); break;
            case TdsKind.DateTime: w.B(0x6F); w.B(8); break;
            case TdsKind.Guid: w.B(0x24); w.B(16); break;
            case TdsKind.NVarChar: w.B(0xE7); w.U16(Size * 2); w.Bytes(TdsWriter.Collation); break;
            case TdsKind.NVarCharMax: w.B(0xE7); w.U16(0xFFFF); w.Bytes(TdsWriter.Collation); break;
            case TdsKind.NText:
                w.B(0x63); w.I32(0x7FFFFFFE); w.Bytes(TdsWriter.Collation);
                WriteTableParts(w); break;
            case TdsKind.VarBinaryMax: w.B(0xA5); w.U16(0xFFFF); break;
            case TdsKind.Image: w.B(0x22); w.I32(0x7FFFFFFF); WriteTableParts(w); break;
        }
        w.BVarChar(Name);
    }

    void WriteTableParts(TdsWriter w)
    {
        if (string.IsNullOrEmpty(TableName)) { w.B(0); return; }
        w.B(1); w.USVarChar(TableName);
    }

    static readonly byte[] TextPtr = new byte[16];
    static readonly byte[] TimeStamp = new byte[8];

    public void WriteValue(TdsWriter w, object v)
    {
        bool isNull = v == null || v is DBNull;
        if (!Nullable && Kind is TdsKind.Int1 or TdsKind.Int2 or TdsKind.Int4 or TdsKind.Int8 or TdsKind.Bit or TdsKind.Flt4 or TdsKind.Flt8 or TdsKind.Money or TdsKind.DateTime)
        {
            // fixed-length type: the value without its length byte
            var tmp = new TdsWriter();
            WriteValueN(tmp, v, false);
            var b = tmp.Buf.ToArray();
            w.Buf.Write(b, 1, b.Length - 1);
            return;
        }
        WriteValueN(w, v, isNull);
    }

    void WriteValueN(TdsWriter w, object v, bool isNull)
    {
        switch (Kind)
        {
            case TdsKind.Int1: case TdsKind.Int2: case TdsKind.Int4: case TdsKind.Int8:
                {
                    int n = Kind == TdsKind.Int1 ? 1 : Kind == TdsKind.Int2 ? 2 : Kind == TdsKind.Int4 ? 4 : 8;
                    if (isNull) { w.B(0); return; }
                    long x = Convert.ToInt64(v is bool bb ? (bb ? 1 : 0) : v);
                    w.B((byte)n);
                    if (n == 1) w.B((byte)x); else if (n == 2) w.U16((int)x); else if (n == 4) w.I32((int)x); else w.I64(x);
                    return;
                }
            case TdsKind.Bit:
                if (isNull) { w.B(0); return; }
                w.B(1); w.B((byte)(ToBool(v) ? 1 : 0)); return;
            case TdsKind.Flt4:
                if (isNull) { w.B(0); return; }
                w.B(4); w.Bytes(BitConverter.GetBytes(Convert.ToSingle(v))); return;
            case TdsKind.Flt8:
                if (isNull) { w.B(0); return; }
                w.B(8); w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); return;
            case TdsKind.Money:
                {
                    if (isNull) { w.B(0); return; }
                    long m = (long)Math.Round(Convert.ToDecimal(v) * 10000m);
                    w.B(8); w.I32((int)(m >> 32)); w.I32((int)m); return;
                }
            case TdsKind.Numeric:
                {
                    if (isNull) { w.B(0); return; }
                    decimal d = Math.Round(Convert.ToDecimal(v), Scale, MidpointRounding.AwayFromZero);
                    var mag = BigInteger.Abs(new BigInteger(d * Pow10(Scale)));
                    w.B(17); w.B((byte)(d < 0 ? 0 : 1));
                    var bytes = mag.ToByteArray();
                    var outb = new byte[16];
                    Array.Copy(bytes, outb, Math.Min(16, bytes.Length));
                    w.Bytes(outb); return;
                }
            case TdsKind.DateTime:
                {
                    if (isNull) { w.B(0); return; }
                    DateTime dt = v is DateOnly dov ? dov.ToDateTime(TimeOnly.MinValue) : Convert.ToDateTime(v);
                    var basis = new DateTime(1900, 1, 1);
                    int days = (int)Math.Floor((dt.Date - basis).TotalDays);
                    long ticks = (long)Math.Round(dt.TimeOfDay.Ticks / 10000.0 * 0.3);
                    if (ticks >= 25920000) { ticks = 0; days++; }
                    w.B(8); w.I32(days); w.I32((int)ticks); return;
                }
            case TdsKind.Guid:
                if (isNull) { w.B(0); return; }
                w.B(16); w.Bytes((v is Guid g ? g : Guid.Parse(v.ToString())).ToByteArray()); return;
            case TdsKind.NVarChar:
                {
                    if (isNull) { w.U16(0xFFFF); return; }
                    var b = Encoding.Unicode.GetBytes(AsString(v));
                    w.U16(b.Length); w.Bytes(b); return;
                }
            case TdsKind.NVarCharMax:
            case TdsKind.VarBinaryMax:
                {
                    if (isNull) { w.I64(-1); return; }
                    var b = Kind == TdsKind.VarBinaryMax ? (byte[])v : Encoding.Unicode.GetBytes(AsString(v));
                    w.I64(b.Length);
                    if (b.Length > 0) { w.I32(b.Length); w.Bytes(b); }
                    w.I32(0); return;
                }
            case TdsKind.NText:
            case TdsKind.Image:
                {
                    if (isNull) { w.B(0); return; }
                    var b = Kind == TdsKind.Image ? (byte[])v : Encoding.Unicode.GetBytes(AsString(v));
                    w.B(16); w.Bytes(TextPtr); w.Bytes(TimeStamp); w.I32(b.Length); w.Bytes(b); return;
                }
        }
    }

    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }

    static bool ToBool(object v) => v switch
    {
        bool b => b,
        System.Collections.BitArray ba => ba.Length > 0 && ba[0],
        string s => s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase),
        _ => Convert.ToDouble(v) != 0
    };

    public static string AsString(object v) => v switch
    {
        string s => s,
        Guid g => g.ToString().ToUpperInvariant(),
        DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff"),
        IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture),
        _ => v.ToString()
    };
}
